' Saves the movie typed into the form into the Jet database mymovies.mdb, using late-bound ADODB
' connection and recordset objects. If a cover is loaded, it first writes the full-size cover and
' three 100x140-bounded copies (plain, "Online" badge, "Out" badge) under one GUID stem. It then
' finds or creates the director and certification rows, inserts the title, reads back the newest
' title id, and links genres and actors to it. Missing people are filled in from the data provider
' chosen in cmbProvider through RetrievePerson and ReleasePerson. The form is then cleared, so the
' actor lists must stay aligned with lstActors by index until this runs.
Imports System.Web
Imports System.Drawing
Imports System.Drawing.Graphics
Imports System.Security.Cryptography
Imports System.DirectoryServices
Imports System.Xml
Imports System.Collections

Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' strFolder is stored as nvcFolder, cut to 255 characters, and a Nothing folder becomes an
    ''' empty string; intDiscNumber is stored as intOfflineNumber.
    ''' </summary>
    Private Sub AddTitle(ByVal strFolder As String, ByVal intDiscNumber As Integer)
        ' The selected provider name is the key into hshDataProviders, and it is written as
        ' nvcDataProvider on every director, actor and title row this method inserts.
        strDataProviderName = cmbProvider.Items(cmbProvider.SelectedIndex)

        Dim objDataProvider As Object = hshDataProviders(strDataProviderName)

        If Not picCover.Image Is Nothing Then
            ' One GUID names all four cover files, so they share a stem: GUID.jpg, tmbGUID.jpg,
            ' onlGUID.jpg and outGUID.jpg. Only that stem is later stored in nvcCover.
            Dim strGUID As String = Guid.NewGuid.ToString()
            Dim strCoverFile As String = strGUID & ".jpg"
            Dim strThumbnail As String = "tmb" & strGUID & ".jpg"
            Dim strOnline As String = "onl" & strGUID & ".jpg"
            Dim strOut As String = "out" & strGUID & ".jpg"

            ' The full-size cover is always re-encoded as JPEG, whatever format it was loaded
            ' from.
            picCover.Image.Save(GetDatabasePath() & "Covers/" & strCoverFile, System.Drawing.Imaging.ImageFormat.Jpeg)

            Dim intNewWidth, intNewHeight As Integer

            intNewWidth = 1
            intNewHeight = 1

            Dim intSrcWidth As Integer = picCover.Image.Width
            Dim intSrcHeight As Integer = picCover.Image.Height

            ' Fits the cover into a 100 by 140 box while keeping its aspect ratio. For a 400x500
            ' cover, 4 > 3.57, so width is 100 and height is 500*(100/400) = 125. For 300x600, 3 <
            ' 4.29, so height is 140 and width is 300*(140/600) = 70. "/" is floating-point
            ' division, and the result is rounded when it is assigned to Integer.
            If intSrcWidth / 100 > intSrcHeight / 140 Then
                intNewWidth = 100
                intNewHeight = intSrcHeight * (intNewWidth / intSrcWidth)
            Else
                intNewWidth = intSrcWidth * (140 / intSrcHeight)
                intNewHeight = 140
            End If

            ' The Bitmap constructor already scales the cover. Drawing over it again with bicubic
            ' interpolation gives the smoother thumbnail that is saved as tmbGUID.jpg.
            Dim bmpThumbnailCover As New Bitmap(picCover.Image, intNewWidth, intNewHeight)
            Dim grxThumbnailCover As Graphics = System.Drawing.Graphics.FromImage(bmpThumbnailCover)
            grxThumbnailCover.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

            grxThumbnailCover.DrawImage(picCover.Image, 0, 0, intNewWidth, intNewHeight)
            bmpThumbnailCover.Save(GetDatabasePath() & "Covers/" & strThumbnail, System.Drawing.Imaging.ImageFormat.Jpeg)
            grxThumbnailCover.Dispose()
            bmpThumbnailCover.Dispose()

            ' Same scaled image as the thumbnail, with a 56x56 badge at the top-right corner. For
            ' a 70-pixel-wide thumbnail the badge starts at x = 14. Narrower than 56 gives a
            ' negative x, and the badge's left side falls outside the bitmap.
            Dim bmpOnlineCover As New Bitmap(picCover.Image, intNewWidth, intNewHeight)
            Dim grxOnlineCover As Graphics = System.Drawing.Graphics.FromImage(bmpOnlineCover)
            grxOnlineCover.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

            grxOnlineCover.DrawImage(picCover.Image, 0, 0, intNewWidth, intNewHeight)
            ' The badge comes from the install folder, not the database folder. Using disposes it,
            ' releasing the file FromFile opened.
            Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Online.png")
                grxOnlineCover.DrawImage(imgBadge, intNewWidth - 56, 0, 56, 56)
            End Using

            bmpOnlineCover.Save(GetDatabasePath() & "Covers/" & strOnline, System.Drawing.Imaging.ImageFormat.Jpeg)
            grxOnlineCover.Dispose()
            bmpOnlineCover.Dispose()

            ' Third copy, built the same way but stamped with the Out badge.
            Dim bmpOutCover As New Bitmap(picCover.Image, intNewWidth, intNewHeight)
            Dim grxOutCover As Graphics = System.Drawing.Graphics.FromImage(bmpOutCover)
            grxOutCover.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

            grxOutCover.DrawImage(picCover.Image, 0, 0, intNewWidth, intNewHeight)
            Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Out.png")
                grxOutCover.DrawImage(imgBadge, intNewWidth - 56, 0, 56, 56)
            End Using

            bmpOutCover.Save(GetDatabasePath() & "Covers/" & strOut, System.Drawing.Imaging.ImageFormat.Jpeg)
            grxOutCover.Dispose()
            bmpOutCover.Dispose()

            ' A non-empty OpenCoverFile.FileName is what later steps treat as "a cover exists",
            ' both for the stored width and height and for the nvcCover stem.
            OpenCoverFile.FileName = GetDatabasePath() & "Covers\" & strCoverFile
        End If

        If strFolder = Nothing Then
            strFolder = ""
        End If

        If intDiscNumber = Nothing Then
            intDiscNumber = 0
        End If

        Dim objConnection As Object
        Dim objRecordSet As Object
        Dim strSQL As String

        ' Each setup step shows a localized message and leaves the method if it fails. Cover files
        ' written above stay on disk in that case.
        Try
            objConnection = CreateObject("ADODB.Connection")
        Catch ex As Exception
            MsgBox(LocalizationString(10441))
            Exit Sub
        End Try

        Try
            ' Jet 4.0 OLE DB provider, opening mymovies.mdb directly under the database path.
            objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb")
        Catch ex As Exception
            MsgBox(LocalizationString(10442))
            Exit Sub
        End Try

        Try
            objRecordSet = CreateObject("ADODB.Recordset")
        Catch ex As Exception
            MsgBox(LocalizationString(10443))
            ' The connection is the only object opened so far, so it is the only one closed on
            ' this failure.
            objConnection.Close()
            Exit Sub
        End Try

        Dim strDVDRelease As Object
        If txtDVDRelease.Text <> "" Then
            ' Builds a Jet date literal. Text parsed in the current culture as 5 March 2004
            ' becomes #2004-03-05#. Empty text becomes an unquoted NULL, so the literal is
            ' concatenated into the INSERT as is.
            strDVDRelease = "#" & CType(txtDVDRelease.Text, DateTime).ToString("yyyy-MM-dd") & "#"
        Else
            strDVDRelease = "NULL"
        End If

        'Retrieve Director identifier

        Dim intCoverWidth As Integer = 0
        Dim intCoverHeight As Integer = 0

        ' The stored cover size is the full-size image's size, not the thumbnail's.
        If OpenCoverFile.FileName <> "" Then
            intCoverWidth = picCover.Image.Width
            intCoverHeight = picCover.Image.Height
        End If

        Dim intDirectorID As Integer = 0
        Dim strCover As String

        ' Directors are matched by name alone: the name in the director box. strDirectorIdentifier
        ' is set when a provider's title is loaded.
        strSQL = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(txtDirector.Text) & "'"
        ' EOF here means no director with this name exists yet, so one is fetched from the
        ' provider and inserted.
        objRecordSet.Open(strSQL, objConnection)

        If objRecordSet.EOF Then
            ' %1 in the localized status text is replaced by the director's name. DoEvents lets
            ' the status bar repaint before the provider call.
            sbpStatus.Text = Replace(LocalizationString(10141), "%1", txtDirector.Text)
            Application.DoEvents()

            Dim xdcPerson As XmlDocument

            'object objDataProvider is declared before the If above
            xdcPerson = objDataProvider.RetrievePerson(strDirectorIdentifier)

            Dim strDirectorImage As String = ""
            Dim intImageWidth As Integer = 0
            Dim intImageHeight As Integer = 0
            Dim strBiography As String = ""

            If Not xdcPerson Is Nothing Then
                Dim xndImage As XmlNode
                ' Only an Image element with Type 'Headshot' is used. Its Location child holds the
                ' path of a file that is loaded and re-saved as JPEG under Photos.
                xndImage = xdcPerson.SelectSingleNode("Person/Images/Image[@Type = 'Headshot']")

                If Not xndImage Is Nothing Then
                    Dim imgPhoto As Image
                    imgPhoto = System.Drawing.Image.FromFile(xndImage.SelectSingleNode("Location").InnerText)

                    Dim strGUID As String = Guid.NewGuid().ToString()
                    ' nvcImage receives only the GUID, without folder or extension.
                    strDirectorImage = strGUID

                    imgPhoto.Save(GetDatabasePath() & "Photos/" & strGUID & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)

                    intImageWidth = imgPhoto.Width
                    intImageHeight = imgPhoto.Height

                    ' Disposing the photo releases the file that FromFile opened.
                    imgPhoto.Dispose()
                End If

                If Not xdcPerson.SelectSingleNode("Person/Biography") Is Nothing Then
                    strBiography = xdcPerson.SelectSingleNode("Person/Biography").InnerText
                End If
            End If

            objDataProvider.ReleasePerson(strDirectorIdentifier)

            ' A director with no data gets an empty image name, a 0x0 size and an empty biography.
            ' The provider identifier is stored so the row can be traced back to its source.
            strSQL = "INSERT INTO tblDirectors (nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography, nvcDataProvider, nvcDataProviderId) VALUES ('" & SecureSQL(txtDirector.Text) & "', '" & SecureSQL(strDirectorImage) & "', " & intImageWidth & ", " & intImageHeight & ",'" & SecureSQL(strBiography) & "', '" & SecureSQL(strDataProviderName) & "', '" & SecureSQL(strDirectorIdentifier) & "')"
            objConnection.Execute(strSQL)

            ' Execute returns no new key, so the id is read back by querying the same name again.
            ' If several rows share the name, the first row the query returns is used.
            strSQL = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(txtDirector.Text) & "'"
            objRecordSet.Close()
            objRecordSet.Open(strSQL, objConnection)
            If objRecordSet.EOF Then
                intDirectorID = 0
            Else
                intDirectorID = objRecordSet.Fields("intID").Value
            End If
        Else
            intDirectorID = objRecordSet.Fields("intID").Value
        End If

        'Retrieve certification identifier

        If cmbMPAARating.SelectedIndex > 0 Then
            ' Any SelectedIndex above 0 uses the chosen certification name. Index 0 and no
            ' selection (-1) both look up 'Unrated'.
            strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = '" & SecureSQL(cmbMPAARating.Items(cmbMPAARating.SelectedIndex)) & "'"
        Else
            strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = 'Unrated'"
        End If

        Dim intMPAARatingID As Integer

        ' The one recordset object is reused throughout, so it is closed before every new Open.
        objRecordSet.Close()
        objRecordSet.Open(strSQL, objConnection)
        ' A missing certification row is inserted and then re-queried by name, the same pattern as
        ' for directors.
        If objRecordSet.EOF Then
            If cmbMPAARating.SelectedIndex > 0 Then
                objConnection.Execute("INSERT INTO tblCertifications (nvcName) VALUES ('" & SecureSQL(cmbMPAARating.Items(cmbMPAARating.SelectedIndex)) & "')")

                strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = '" & SecureSQL(cmbMPAARating.Items(cmbMPAARating.SelectedIndex)) & "'"
            Else
                objConnection.Execute("INSERT INTO tblCertifications (nvcName) VALUES ('Unrated')")

                strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = 'Unrated'"
            End If

            objRecordSet.Close()
            objRecordSet.Open(strSQL, objConnection)
            If objRecordSet.EOF Then
                intMPAARatingID = 0
            Else
                intMPAARatingID = objRecordSet.Fields("intID").Value
            End If
        Else
            intMPAARatingID = objRecordSet.Fields("intID").Value
        End If

        'Make SQL

        If txtProductionYear.Text = "" Then
            ' Empty production year, runtime and rating default to 1900, 0 and 0. These defaults
            ' are written into the text boxes, which are cleared at the end anyway.
            txtProductionYear.Text = "1900"
        End If

        If txtRuntime.Text = "" Then
            txtRuntime.Text = "0"
        End If

        If txtRating.Text = "" Then
            txtRating.Text = "0"
        End If

        strCover = ""
        If OpenCoverFile.FileName <> "" Then
            ' Removes as many leading characters as GetDatabasePath() & "/Covers" has, then the
            ' last four. With path "D:\DB\" and FileName "D:\DB\Covers\abc.jpg" (20 characters),
            ' Right keeps 20 - 13 = 7 characters, "abc.jpg", and Left leaves "abc". Only lengths
            ' matter, so "/" versus "\" makes no difference.
            strCover = Strings.Right(OpenCoverFile.FileName, Len(OpenCoverFile.FileName) - Len(GetDatabasePath() & "/Covers"))
            strCover = Strings.Left(strCover, Len(strCover) - 4)
        End If

        ' Text fields are cut to 255 characters before SecureSQL; the description is not cut. The
        ' two Checked values become True or False in the SQL text. Rating and runtime go through
        ' Val, so "7.6" becomes 7.6 and then 8 after CInt. The year is converted directly with
        ' CInt.
        strSQL = "INSERT INTO tblTitles (nvcLocalTitle, nvcOriginalTitle, ntxDescription, nvcDirector, intDirector, intProductionYear, " & _
                    "datDVDRelease, intRating, intRuntime, nvcFolder, nvcCover, intCoverWidth, intCoverHeight, nvcTrailerUrl, bitOnline, " & _
                    "intOfflineNumber, nvcTagLine, bitWatched, intCertification, nvcCertificationCause, nvcDataProvider, nvcDataProviderId) " & _
                    "VALUES ('" & SecureSQL(Strings.Left(txtLocalTitle.Text, 255)) & "','" & SecureSQL(Strings.Left(txtOriginalTitle.Text, 255)) & "','" & SecureSQL(txtDescription.Text) & "','" & SecureSQL(Strings.Left(txtDirector.Text, 255)) & "'," & intDirectorID & "," & _
                    CInt(txtProductionYear.Text) & ", " & strDVDRelease & ", " & CInt(Val(txtRating.Text)) & ", " & CInt(Val(txtRuntime.Text)) & ", '" & SecureSQL(Strings.Left(strFolder, 255)) & "', '" & SecureSQL(strCover) & "', " & intCoverWidth & ", " & intCoverHeight & ", '" & SecureSQL(Strings.Left(txtTrailerUrl.Text, 255)) & "', " & _
                    rbtOnline.Checked & "," & intDiscNumber & ",'" & SecureSQL(Strings.Left(txtTagLine.Text, 255)) & "', " & chkWatched.Checked & "," & intMPAARatingID & ", '" & SecureSQL(Strings.Left(txtMPAARatingCause.Text, 255)) & "', '" & SecureSQL(strDataProviderName) & "', '" & SecureSQL(strDataProviderId) & "')"

        objConnection.Execute(strSQL)

        'Retrieve the added movie

        strSQL = "SELECT intID FROM tblTitles ORDER BY intID DESC;"

        Dim intTitleID As Integer

        ' The new title's id is taken as the highest intID in tblTitles, the first row of the
        ' descending query.
        objRecordSet.Close()
        objRecordSet.Open(strSQL, objConnection)
        If Not objRecordSet.EOF Then
            intTitleID = objRecordSet.Fields("intID").Value

            'Add all ganres to the database
            strSQL = "DELETE FROM tblTitleGenre WHERE intTitle = " & intTitleID

            ' Existing genre links for this id are deleted first, so the links end up matching
            ' txtGenre exactly.
            objConnection.Execute(strSQL)

            ' Genres are pipe-separated, so "Action|Drama" gives two. An empty field gives one
            ' empty entry, which is skipped as UpdateTitle skips it.
            Dim strGenres() As String = txtGenre.Text.Split("|")
            Dim strGenre As String

            For Each strGenre In strGenres
                ' A genre is linked only if it is in aryGenres and also has a row in tblGenres.
                ' Any other non-empty name is reported and skipped.
                Dim arlTemp As ArrayList = New ArrayList(aryGenres)
                If arlTemp.Contains(strGenre) Then
                    strSQL = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(strGenre) & "'"

                    objRecordSet.Close()
                    objRecordSet.Open(strSQL, objConnection)
                    If Not objRecordSet.EOF Then
                        Dim intGenreID As Integer = objRecordSet.Fields("intID").Value

                        strSQL = "INSERT INTO tblTitleGenre (intTitle, intGenre) VALUES (" & intTitleID & ", " & intGenreID & ")"

                        objConnection.Execute(strSQL)
                    End If
                ElseIf strGenre <> "" Then
                    MsgBox("The genre '" & strGenre & "' is not a valid genre. The genre won't be stored.")
                End If
            Next

            'Check actors

            Dim intCount As Integer
            ' Actors are walked by index, so lstActors item i pairs with aryActorIdentifiers(i)
            ' and aryActorCharacters(i).
            For intCount = 0 To lstActors.Items.Count - 1
                Dim strActor As String = lstActors.Items(intCount)

                strSQL = "SELECT intID FROM tblActors WHERE nvcName = '" & SecureSQL(strActor) & "'"

                objRecordSet.Close()
                objRecordSet.Open(strSQL, objConnection)
                If objRecordSet.EOF Then
                    sbpStatus.Text = Replace(LocalizationString(10143), "%1", strActor)
                    Application.DoEvents()

                    ' The provider identifier is read only for actors not yet in tblActors.
                    ' Existing actors are matched by name and reuse their row.
                    Dim strActorIdentifier As String = aryActorIdentifiers(intCount)
                    Dim xdcPerson As XmlDocument

                    'object objDataProvider is declared before the If above
                    xdcPerson = objDataProvider.RetrievePerson(strActorIdentifier)

                    Dim strActorImage As String = ""
                    Dim intImageWidth As Integer = 0
                    Dim intImageHeight As Integer = 0
                    Dim strBiography As String = ""

                    If Not xdcPerson Is Nothing Then
                        Dim xndImage As XmlNode = xdcPerson.SelectSingleNode("Person/Images/Image[@Type = 'Headshot']")

                        If Not xndImage Is Nothing Then
                            Dim imgPhoto As Image = System.Drawing.Image.FromFile(xndImage.SelectSingleNode("Location").InnerText)

                            Dim strGUID As String = Guid.NewGuid().ToString()
                            strActorImage = strGUID

                            imgPhoto.Save(GetDatabasePath() & "Photos/" & strGUID & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)

                            intImageWidth = imgPhoto.Width
                            intImageHeight = imgPhoto.Height

                            imgPhoto.Dispose()
                        End If

                        If Not xdcPerson.SelectSingleNode("Person/Biography") Is Nothing Then
                            strBiography = xdcPerson.SelectSingleNode("Person/Biography").InnerText
                        End If
                    End If

                    objDataProvider.ReleasePerson(strActorIdentifier)

                    strSQL = "INSERT INTO tblActors (nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography, nvcDataProvider, nvcDataProviderId) VALUES ('" & SecureSQL(strActor) & "', '" & SecureSQL(strActorImage) & "', " & intImageWidth & ", " & intImageHeight & ",'" & SecureSQL(strBiography) & "', '" & SecureSQL(strDataProviderName) & "', '" & SecureSQL(strActorIdentifier) & "')"
                    objConnection.Execute(strSQL)

                    ' The id is read back by name, as for directors, before the title link is
                    ' written.
                    strSQL = "SELECT intID FROM tblActors WHERE nvcName = '" & SecureSQL(strActor) & "'"
                    objRecordSet.Close()
                    objRecordSet.Open(strSQL, objConnection)
                    If Not objRecordSet.EOF Then
                        Dim intActorID As Integer = objRecordSet.Fields("intID").Value

                        ' A nonzero id counts as True, so an id of 0 adds no link. Non-empty
                        ' characters are cut to 255.
                        If intActorID Then
                            Dim strCharacter As String = aryActorCharacters(intCount)

                            If strCharacter <> "" Then
                                strCharacter = Strings.Left(strCharacter, 255)
                            End If

                            strSQL = "INSERT INTO tblTitleActor (intTitle, intActor, nvcCharacter) VALUES (" & intTitleID & "," & intActorID & ",'" & SecureSQL(strCharacter) & "')"
                            objConnection.Execute(strSQL)
                        End If
                    End If
                Else
                    ' An existing actor is linked directly with its character, without calling the
                    ' provider.
                    Dim intActorID As Integer = objRecordSet.Fields("intID").Value

                    If intActorID Then
                        Dim strCharacter As String = aryActorCharacters(intCount)

                        If strCharacter <> "" Then
                            strCharacter = Strings.Left(strCharacter, 255)
                        End If

                        strSQL = "INSERT INTO tblTitleActor (intTitle, intActor, nvcCharacter) VALUES (" & intTitleID & "," & intActorID & ",'" & SecureSQL(strCharacter) & "')"
                        objConnection.Execute(strSQL)
                    End If
                End If
            Next
        End If

        ' The connection is closed only after every insert for the title, its genres and its
        ' actors.
        objConnection.Close()

        ' Runs after the database is closed and before the form is reset.
        SetAmountReached()

        sbpStatus.Text = LocalizationString(10071)

        ' The form is reset for the next title.
        txtLocalTitle.Text = ""
        txtOriginalTitle.Text = ""
        txtProductionYear.Text = ""
        txtDVDRelease.Text = ""
        txtGenre.Text = ""
        txtRating.Text = ""
        txtTrailerUrl.Text = ""
        txtRuntime.Text = ""
        txtDescription.Text = ""
        txtTagLine.Text = ""
        txtDirector.Text = ""
        ' The director and title identifiers come from the last provider title loaded, so they are
        ' emptied with the fields.
        strDirectorIdentifier = ""
        strDataProviderId = ""
        cmbMPAARating.ResetText()
        txtMPAARatingCause.Text = ""
        chkWatched.Checked = False

        ' All three actor lists are cleared together with lstActors, so index pairing starts fresh
        ' for the next title.
        aryActorDataProviders.Clear()
        aryActorIdentifiers.Clear()
        aryActorCharacters.Clear()
        lstActors.Items.Clear()

        picCover.Image = Nothing
        ' Emptying FileName keeps the next title, if it has no cover, from reusing this cover's
        ' stem and size.
        OpenCoverFile.FileName = ""

        PopulateCmbMovies()

        lstResults.Items.Clear()
        txtSearch.Text = ""
    End Sub

End Class
