' Imports a DVD Profiler XML collection export into the movie database. For each owned DVD with a
' title and an ID, it adds or updates a title along with its director, certification, genres,
' actors, headshot photos and cover images. The click handler remembers the chosen XML file and
' export folder in mymovies.exe.config. It then walks every Collection/DVD node, matches existing
' titles by their import id and stamps each touched row with a fresh run GUID. After the loop it
' removes imported titles that still carry an older GUID together with their cover files, purges
' dangling actor links, and deletes any file in Covers that no title references.
Imports System.Data.OleDb
Imports System.Xml
Imports System.IO
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The two dialogs run in order, and the import starts only when both return OK and the chosen
    ''' folder has an IMAGES subfolder. Cancelling either dialog skips the import but still reaches
    ''' the config save and the combo refresh at the end. Each dialog is preloaded from the config
    ''' only when the stored file or folder still exists on disk.
    ''' </summary>
    Private Sub mitDVDProfiler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitDVDProfiler.Click
        ' Collects one line per title whose online location from the notes does not exist on disk.
        ' All of them are shown in a single message box after the import instead of interrupting
        ' the loop.
        Dim ErrMessage As String = ""

        ' The application's own config file is edited as plain XML, so the last used import file
        ' and folder can be written back with Save when the handler ends.
        Dim ConfigurationFile As XmlDocument = New XmlDocument()
        ConfigurationFile.Load(GetInstallPath() & "mymovies.exe.config")


        ' The appSettings entry keyed DVDProfilerFile holds the last imported XML path. If the
        ' entry is absent or the file is gone, the file dialog opens with its current name.
        Dim xmlImportFile As XmlNode = ConfigurationFile.SelectSingleNode("configuration/appSettings/add[@key = 'DVDProfilerFile']")
        If Not xmlImportFile Is Nothing Then
            If File.Exists(GetNodeAttribute(xmlImportFile, "value", "")) Then
                SelectImportFile.FileName = GetNodeAttribute(xmlImportFile, "value", "")
            End If
        End If
        If SelectImportFile.ShowDialog() = DialogResult.OK Then
            ' This writes the new path into the in-memory document only. It reaches disk when the
            ' whole config is saved at the end of the handler.
            SetNodeAttribute(xmlImportFile, "value", SelectImportFile.FileName)

            ' The export folder follows the same pattern, stored under the DVDProfilerPath key.
            Dim xmlImportFolder As XmlNode = ConfigurationFile.SelectSingleNode("configuration/appSettings/add[@key = 'DVDProfilerPath']")
            If Not xmlImportFolder Is Nothing Then
                If Directory.Exists(GetNodeAttribute(xmlImportFolder, "value", "")) Then
                    SelectImportFolder.SelectedPath = GetNodeAttribute(xmlImportFolder, "value", "")
                End If
            End If
            If SelectImportFolder.ShowDialog() = DialogResult.OK Then
                SetNodeAttribute(xmlImportFolder, "value", SelectImportFolder.SelectedPath)

                ' The export folder must contain an IMAGES subfolder, where cover scans are looked
                ' up by DVD id. Without it nothing is imported and only a localized message is
                ' shown.
                If Directory.Exists(SelectImportFolder.SelectedPath & "\IMAGES") Then
                    ' One Jet OLE DB connection to mymovies.mdb serves every lookup, insert and
                    ' update in the loop. Each query gets a fresh command, and each reader is
                    ' closed before the next command runs on this connection.
                    Dim movieDBConnection As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;"), movieDBCommand As OleDbCommand = movieDBConnection.CreateCommand(), movieDBReader As OleDbDataReader

                    movieDBConnection.Open()

                    Dim DVDProfiler As XmlDocument = New XmlDocument
                    ' The whole export is parsed into memory before any row is touched, so a
                    ' malformed file fails here with the database still unchanged.
                    DVDProfiler.Load(SelectImportFile.FileName)

                    Dim DVDList As XmlNodeList, DVD As XmlNode, Title As XmlNode


                    DVDList = DVDProfiler.SelectNodes("Collection/DVD")

                    ' A new GUID is created for each run, and every title inserted or updated
                    ' below is stamped with it in nvcImportGuid. After the loop, any imported
                    ' title still holding an older GUID was not matched in this run and gets
                    ' deleted.
                    Dim ImportGuid As Object = Guid.NewGuid.ToString


                    For Each DVD In DVDList
                        ' Only entries whose CollectionType text is exactly "Owned" are imported.
                        ' Entries without that element, or with any other value, are skipped
                        ' without a message.
                        Title = DVD.SelectSingleNode("CollectionType")
                        If Not Title Is Nothing Then
                            If Title.InnerText = "Owned" Then
                                Dim txtTitle As String = ""
                                Dim txtOriginalTitle As String = ""


                                ' The Title text fills both nvcLocalTitle and nvcOriginalTitle,
                                ' since the original title below is a plain copy of it. Entries
                                ' with an empty or missing title are skipped.
                                Title = DVD.SelectSingleNode("Title")
                                If Not Title Is Nothing Then
                                    txtTitle = Title.InnerText
                                End If
                                txtOriginalTitle = txtTitle

                                If txtTitle <> "" Then
                                    Dim txtImportId As String = ""
                                    ' The ID text becomes nvcImportId, which links a database row
                                    ' to this DVD across imports; it also names the cover scan
                                    ' file. Entries without an ID are skipped.
                                    Dim ID As XmlNode = DVD.SelectSingleNode("ID")
                                    If Not ID Is Nothing Then
                                        txtImportId = ID.InnerText
                                    End If
                                    If txtImportId <> "" Then
                                        ' Shows the current title in the status bar. DoEvents lets
                                        ' the form repaint during what can be a long loop on the
                                        ' UI thread.
                                        sbpStatus.Text = LocalizationString(10496) & " '" & txtTitle & "'"
                                        Application.DoEvents()

                                        Dim Overview As XmlNode
                                        Dim txtDescription As String = ""
                                        Overview = DVD.SelectSingleNode("Overview")
                                        If Not Overview Is Nothing Then
                                            txtDescription = Overview.InnerText
                                        End If

                                        Dim Credits As XmlNodeList, Credit As XmlNode
                                        ' Only the first credit typed Direction or Director is
                                        ' used. Its first, middle and last names are joined with
                                        ' single spaces, so a credit with only LastName yields a
                                        ' leading space, for example " Smith". With no director
                                        ' credit, txtCrew stays empty and the director lookup
                                        ' below runs with an empty name.
                                        Credits = DVD.SelectNodes("Credits/Credit")
                                        Dim txtCrew As String = ""
                                        For Each Credit In Credits
                                            Dim type As XmlNode = Credit.SelectSingleNode("CreditType")
                                            If type.InnerText = "Direction" Or type.InnerText = "Director" Then
                                                Dim FirstName As XmlNode = Credit.SelectSingleNode("FirstName")
                                                Dim MiddleName As XmlNode = Credit.SelectSingleNode("MiddleName")
                                                Dim LastName As XmlNode = Credit.SelectSingleNode("LastName")
                                                If Not FirstName Is Nothing Then
                                                    txtCrew = FirstName.InnerText
                                                End If
                                                If Not MiddleName Is Nothing Then
                                                    txtCrew = txtCrew & " " & MiddleName.InnerText
                                                End If
                                                If Not LastName Is Nothing Then
                                                    txtCrew = txtCrew & " " & LastName.InnerText
                                                    Exit For
                                                End If
                                                Exit For
                                            End If
                                        Next


                                        ' 1900 is the fallback year when ProductionYear is missing
                                        ' or not numeric. Numeric text is converted implicitly to
                                        ' Integer.
                                        Dim txtYearProduction As Integer = 1900
                                        Dim ProductionYear As XmlNode = DVD.SelectSingleNode("ProductionYear")
                                        If Not ProductionYear Is Nothing Then
                                            If IsNumeric(ProductionYear.InnerText) Then
                                                txtYearProduction = ProductionYear.InnerText
                                            End If
                                        End If

                                        ' Nothing marks an unknown release date; it is turned into
                                        ' the SQL word NULL further down. Only text that IsDate
                                        ' accepts is kept.
                                        Dim txtReleasedDVD As String = Nothing
                                        Dim ReleasedDVD As XmlNode = DVD.SelectSingleNode("Released")
                                        If Not ReleasedDVD Is Nothing Then
                                            If IsDate(ReleasedDVD.InnerText) Then
                                                txtReleasedDVD = ReleasedDVD.InnerText
                                            End If
                                        End If

                                        ' The rating defaults to 0. A numeric ReviewFilm from 0 to
                                        ' 10 inclusive is converted implicitly to Integer, which
                                        ' rounds halves to the even neighbour, so "7.5" is stored
                                        ' as 8 and "6.5" as 6.
                                        Dim txtRating As Integer = 0
                                        Dim Review As XmlNode = DVD.SelectSingleNode("Review")
                                        If Not Review Is Nothing Then
                                            Dim ReviewFilm As XmlNode = Review.SelectSingleNode("ReviewFilm")
                                            If Not ReviewFilm Is Nothing Then
                                                If IsNumeric(ReviewFilm.InnerText) Then
                                                    If CDbl(ReviewFilm.InnerText) >= 0 And CDbl(ReviewFilm.InnerText) <= 10 Then
                                                        txtRating = ReviewFilm.InnerText
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The running time is kept only when its text is numeric,
                                        ' otherwise 0 is stored.
                                        Dim txtRuntime As Integer = 0
                                        Dim Runtime As XmlNode = DVD.SelectSingleNode("RunningTime")
                                        If Not Runtime Is Nothing Then
                                            If IsNumeric(Runtime.InnerText) Then
                                                txtRuntime = Runtime.InnerText
                                            End If
                                        End If

                                        ' txtOnline becomes 1 only when the notes hold an
                                        ' ONLINELOCATION tag whose folder exists. That value
                                        ' selects the fuller UPDATE below, which also writes
                                        ' bitOnline and nvcFolder.
                                        Dim txtFolder As String = ""
                                        Dim txtOnline As Integer = 0

                                        Dim Notes As XmlNode = DVD.SelectSingleNode("Notes")
                                        If Not Notes Is Nothing Then
                                            Dim Text As String = Notes.InnerText
                                            ' InStr returns a 1-based position or 0, and a nonzero
                                            ' position counts as True here. The search is binary
                                            ' and so case-sensitive, which means a lowercase tag
                                            ' is ignored.
                                            If InStr(Text, "[ONLINELOCATION=", CompareMethod.Binary) Then
                                                Dim Start As Integer, Pointer As Integer
                                                ' The offsets expect the value in double quotes. For
                                                ' [ONLINELOCATION="D:\M"], the tag starts at 1, so
                                                ' Start is 18 (the D), the "]" is at 23, Pointer is
                                                ' 22, and Mid takes 22 - 18 = 4 characters: D:\M.
                                                ' Without a closing "]", Pointer is -1, and the
                                                ' folder is empty, so the title is not online.
                                                Start = InStr(Text, "[ONLINELOCATION=", CompareMethod.Binary) + 17
                                                Pointer = InStr(Start, Text, "]", CompareMethod.Binary) - 1
                                                Dim Folder As String = Mid(Text, Start, Math.Max(Pointer - Start, 0))
                                                ' A folder that does not exist leaves txtOnline at 0
                                                ' and txtFolder empty. It adds one line naming the
                                                ' path and title to ErrMessage.
                                                If Directory.Exists(Folder) Then
                                                    txtOnline = 1
                                                    txtFolder = Folder
                                                Else
                                                    ErrMessage = ErrMessage & "Online Path '" & Folder & "' for title '" & txtTitle & "' was not found. Title not marked as beeing online." & vbCrLf
                                                End If
                                            End If
                                        End If

                                        ' CollectionNumber feeds intOfflineNumber and is 0 when
                                        ' the element is missing or not numeric.
                                        Dim txtCollectionNumber As Integer = 0
                                        Dim CollectionNumber As XmlNode = DVD.SelectSingleNode("CollectionNumber")
                                        If Not CollectionNumber Is Nothing Then
                                            If IsNumeric(CollectionNumber.InnerText) Then
                                                txtCollectionNumber = CollectionNumber.InnerText
                                            End If
                                        End If
                                        ' txtCertificationName only ever holds one of "Unrated", "G", "PG",
                                        ' "PG-13", "R" or "NC-17". A missing Rating element leaves
                                        ' "Unrated".
                                        Dim txtCertificationName As String = "Unrated"
                                        Dim Rating As XmlNode = DVD.SelectSingleNode("Rating")
                                        If Not Rating Is Nothing Then
                                            Dim txtRatingCode As String = Rating.InnerText
                                            ' The match is case-insensitive, and UCase normalizes
                                            ' the stored name, so "pg-13" becomes "PG-13". "adult"
                                            ' in any case maps to NC-17.
                                            If LCase(txtRatingCode) = "g" Or LCase(txtRatingCode) = "pg" Or LCase(txtRatingCode) = "pg-13" Or LCase(txtRatingCode) = "r" Or LCase(txtRatingCode) = "nc-17" Then
                                                txtCertificationName = UCase(txtRatingCode)
                                            ElseIf LCase(txtRatingCode) = "adult" Then
                                                txtCertificationName = "NC-17"
                                            End If

                                            ' If Unrated, translate the text to US rating
                                            If txtCertificationName = "Unrated" Then

                                                Select Case LCase(txtRatingCode)
                                                    Case "a"
                                                        txtCertificationName = "G"
                                                    Case "7 år"
                                                        txtCertificationName = "PG"
                                                    Case "11 år"
                                                        txtCertificationName = "PG-13"
                                                    Case "15 år"
                                                        txtCertificationName = "R"
                                                    Case "18 år"
                                                        txtCertificationName = "NC-17"
                                                End Select
                                            End If

                                            ' If Unrated, translate the text to US rating
                                            If txtCertificationName = "Unrated" Then

                                                Select Case LCase(txtRatingCode)
                                                    Case "u"
                                                        txtCertificationName = "G"
                                                    Case "pg"
                                                        txtCertificationName = "PG"
                                                    Case "12"
                                                        txtCertificationName = "PG-13"
                                                    Case "15"
                                                        txtCertificationName = "R"
                                                    Case "18"
                                                        txtCertificationName = "NC-17"
                                                End Select
                                            End If

                                            ' If Unrated, translate the text to US rating
                                            If txtCertificationName = "Unrated" Then

                                                Select Case LCase(txtRatingCode)
                                                    Case "g"
                                                        txtCertificationName = "G"
                                                    Case "pg"
                                                        txtCertificationName = "PG"
                                                    Case "m"
                                                        txtCertificationName = "PG-13"
                                                    Case "ma"
                                                        txtCertificationName = "R"
                                                    Case "r"
                                                        txtCertificationName = "NC-17"
                                                End Select
                                            End If


                                        End If

                                        Dim datDVDRelease As Object

                                        ' A known date is written as a Jet date literal, so
                                        ' "2003-05-20" becomes #2003-05-20#. An unknown one is the
                                        ' bare word NULL, which is why both forms are concatenated
                                        ' into the SQL without quotes.
                                        If txtReleasedDVD Is Nothing Then
                                            datDVDRelease = "NULL"
                                        Else
                                            datDVDRelease = "#" & CDate(txtReleasedDVD).ToString("yyyy-MM-dd") & "#"
                                        End If

                                        movieDBCommand = movieDBConnection.CreateCommand
                                        ' Directors are matched by exact name, and the first
                                        ' matching row supplies intDirector.
                                        movieDBCommand.CommandText = ("SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(txtCrew) & "'")
                                        movieDBReader = movieDBCommand.ExecuteReader

                                        Dim intDirector As Integer
                                        If movieDBReader.Read Then ' Flere med samme navn.....
                                            intDirector = movieDBReader.GetInt32(0)
                                            movieDBReader.Close()

                                            ' picActor serves as a scratch holder for headshots.
                                            ' Its previous image is disposed first because an
                                            ' image from Image.FromFile keeps its file open until
                                            ' disposed.
                                            If Not picActor.Image Is Nothing Then picActor.Image.Dispose()
                                            picActor.Image = Nothing
                                            ' For a director already in the table, the headshot is
                                            ' searched in HEADSHOTS by exact name, .gif before
                                            ' .jpg. When found, it is stored again under a new
                                            ' GUID and the row's image fields are overwritten on
                                            ' every import.
                                            If File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & txtCrew & ".gif") Then
                                                picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & txtCrew & ".gif")
                                            ElseIf File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & txtCrew & ".jpg") Then
                                                picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & txtCrew & ".jpg")
                                            End If
                                            If Not picActor.Image Is Nothing Then
                                                Dim NewFile As String = Guid.NewGuid.ToString
                                                ' Photos are always written as JPEG, even when the
                                                ' source is a .gif. The pixel width and height go
                                                ' into the row next to the GUID file name.
                                                picActor.Image.Save(GetDatabasePath() & "Photos/" & NewFile & ".jpg", Imaging.ImageFormat.Jpeg)
                                                Dim Width As Integer = picActor.Image.Width, Height As Integer = picActor.Image.Height
                                                movieDBCommand = movieDBConnection.CreateCommand
                                                movieDBCommand.CommandText = "UPDATE tblDirectors SET nvcImage = '" & NewFile & "', intImageWidth = " & Width & ", intImageHeight = " & Height & " WHERE intId = " & intDirector
                                                movieDBCommand.ExecuteNonQuery()
                                            End If
                                        Else
                                            movieDBReader.Close()
                                            ' --------------------------------------------------------------
                                            movieDBCommand = movieDBConnection.CreateCommand
                                            ' A new director row is inserted with only its name,
                                            ' then read back by that name to get its id. After
                                            ' that, the same headshot search runs, but a photo is
                                            ' stored only when the reread row has no image yet.
                                            movieDBCommand.CommandText = "INSERT INTO tblDirectors (nvcName) VALUES ('" & SecureSQL(txtCrew) & "')"
                                            movieDBCommand.ExecuteNonQuery()

                                            movieDBCommand = movieDBConnection.CreateCommand
                                            movieDBCommand.CommandText = "SELECT intID, nvcImage FROM tblDirectors WHERE nvcName = '" & SecureSQL(txtCrew) & "'"
                                            movieDBReader = movieDBCommand.ExecuteReader

                                            If movieDBReader.Read Then
                                                intDirector = movieDBReader.GetInt32(0)
                                                Dim nvcImage As String
                                                If Not movieDBReader.IsDBNull(1) Then
                                                    nvcImage = movieDBReader.GetString(1)
                                                End If
                                                If nvcImage = "" Then
                                                    If Not picActor.Image Is Nothing Then picActor.Image.Dispose()
                                                    picActor.Image = Nothing
                                                    If File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & txtCrew & ".gif") Then
                                                        picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & txtCrew & ".gif")
                                                    ElseIf File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & txtCrew & ".jpg") Then
                                                        picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & txtCrew & ".jpg")
                                                    End If
                                                    If Not picActor.Image Is Nothing Then
                                                        Dim NewFile As String = Guid.NewGuid.ToString
                                                        picActor.Image.Save(GetDatabasePath() & "Photos/" & NewFile & ".jpg", Imaging.ImageFormat.Jpeg)
                                                        Dim Width As Integer = picActor.Image.Width, Height As Integer = picActor.Image.Height
                                                        movieDBCommand = movieDBConnection.CreateCommand
                                                        movieDBCommand.CommandText = "UPDATE tblDirectors SET nvcImage = '" & NewFile & "', intImageWidth = " & Width & ", intImageHeight = " & Height & " WHERE intId = " & intDirector
                                                        movieDBCommand.ExecuteNonQuery()
                                                    End If
                                                End If
                                            End If
                                            movieDBReader.Close()
                                            ' --------------------------------------------------------------

                                        End If

                                        movieDBCommand = movieDBConnection.CreateCommand
                                        ' txtCertificationName is one of the fixed values listed above, so
                                        ' it is concatenated without SecureSQL.
                                        movieDBCommand.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = '" & txtCertificationName & "'"
                                        ' Certifications work as a lookup table: the name is
                                        ' found, or else inserted and read back. If the row still
                                        ' cannot be read, 0 is used.
                                        movieDBReader = movieDBCommand.ExecuteReader
                                        Dim txtCertification As Integer
                                        If Not movieDBReader.Read Then
                                            movieDBReader.Close()
                                            movieDBCommand.CommandText = "INSERT INTO tblCertifications (nvcName) VALUES ('" & txtCertificationName & "')"
                                            movieDBCommand.ExecuteNonQuery()

                                            movieDBCommand.CommandText = "SELECT intID FROM tblCertifications WHERE nvcName = '" & txtCertificationName & "'"
                                            movieDBReader = movieDBCommand.ExecuteReader

                                            If movieDBReader.Read Then
                                                txtCertification = movieDBReader.GetInt32(0)
                                            Else
                                                txtCertification = 0
                                            End If
                                            movieDBReader.Close()
                                        Else
                                            txtCertification = movieDBReader.GetInt32(0)
                                            movieDBReader.Close()
                                        End If

                                        ' --------------------------------------
                                        Dim nvcCover As String = "", cw As Integer = 0, ch As Integer = 0
                                        ' The cover scan is IMAGES\<id>f.jpg. Saving it produces
                                        ' four files in Covers that share one GUID: the full
                                        ' cover, a tmb thumbnail, an onl thumbnail with the Online
                                        ' badge and an out thumbnail with the Out badge. Only the
                                        ' GUID goes into nvcCover, with the full width and height
                                        ' in cw and ch.
                                        If File.Exists(SelectImportFolder.SelectedPath & "\IMAGES\" & txtImportId & "f.jpg") Then
                                            picCover.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/IMAGES/" & txtImportId & "f.jpg")
                                            Dim NewFile As String = Guid.NewGuid.ToString
                                            cw = picCover.Image.Width
                                            ch = picCover.Image.Height

                                            Dim nCover As String, nCoverThumbnail As String, nCoverOnline As String, nCoverOut As String
                                            ' These tmb, onl and out prefixes are the ones the
                                            ' Covers sweep after the loop strips when matching
                                            ' files back to nvcCover.
                                            nCover = NewFile & ".jpg" : nCoverThumbnail = "tmb" & NewFile & ".jpg" : nCoverOnline = "onl" & NewFile & ".jpg" : nCoverOut = "out" & NewFile & ".jpg"

                                            ' The full-size cover is saved as JPEG under the bare
                                            ' GUID name, whatever the scan's size.
                                            picCover.Image.Save(GetDatabasePath() & "Covers/" & nCover, Imaging.ImageFormat.Jpeg)


                                            ' ------------------------------
                                            ' Tumbnail graphic generation
                                            ' ------------------------------

                                            Dim x As Integer = 1, y As Integer = 1, Width As Integer = picCover.Image.Width, Height As Integer = picCover.Image.Height

                                            ' This fits the thumbnail inside a 100 by 140 box
                                            ' while keeping the aspect ratio. A 600 by 700 scan
                                            ' gives 6 > 5, so x = 100 and y = 700 * 100 / 600 =
                                            ' 116.67, stored as 117. A 500 by 1000 scan gives 5 >
                                            ' 7.14, which is false, so x = 70 and y = 140.
                                            If Width / 100 > Height / 140 Then
                                                x = 100
                                                y = Height * (100 / Width)
                                            Else
                                                x = Width * (140 / Height)
                                                y = 140
                                            End If

                                            ' Generate the thumbnail:
                                            Dim MyBitmap As New Bitmap(picCover.Image, x, y)
                                            ' The bitmap is already a scaled copy. Drawing the
                                            ' cover onto it again with bicubic interpolation
                                            ' replaces that copy with a smoother resample of the
                                            ' same size.
                                            Dim myGraphic As Graphics = Graphics.FromImage(MyBitmap)

                                            myGraphic.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                                            myGraphic.DrawImage(picCover.Image, 0, 0, x, y)

                                            MyBitmap.Save(GetDatabasePath() & "Covers/" & nCoverThumbnail, Imaging.ImageFormat.Jpeg)

                                            ' The graphics and bitmap are disposed after each save
                                            ' because the next two variants reuse the same
                                            ' variables for new objects.
                                            myGraphic.Dispose()
                                            MyBitmap.Dispose()

                                            ' ---------------------------------
                                            ' Online thumbnail graphic generation
                                            ' ---------------------------------

                                            MyBitmap = New Bitmap(picCover.Image, x, y)
                                            myGraphic = Graphics.FromImage(MyBitmap)

                                            myGraphic.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                                            myGraphic.DrawImage(picCover.Image, 0, 0, x, y)
                                            ' The 56 by 56 badge from Images/Online.png in the
                                            ' install folder is drawn flush with the top-right
                                            ' corner at x - 56; for a 100 wide thumbnail it starts
                                            ' at column 44. The Using block releases the badge
                                            ' file right after drawing.
                                            Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Online.png")
                                                myGraphic.DrawImage(imgBadge, x - 56, 0, 56, 56)
                                            End Using

                                            MyBitmap.Save(GetDatabasePath() & "Covers/" & nCoverOnline, Imaging.ImageFormat.Jpeg)
                                            myGraphic.Dispose()
                                            MyBitmap.Dispose()

                                            ' ---------------------------------
                                            ' Out thumbnail graphic generation
                                            ' ---------------------------------

                                            MyBitmap = New Bitmap(picCover.Image, x, y)
                                            myGraphic = Graphics.FromImage(MyBitmap)

                                            myGraphic.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                                            myGraphic.DrawImage(picCover.Image, 0, 0, x, y)
                                            ' Uses the same layout as the online thumbnail, with
                                            ' Images/Out.png as the badge.
                                            Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Out.png")
                                                myGraphic.DrawImage(imgBadge, x - 56, 0, 56, 56)
                                            End Using

                                            MyBitmap.Save(GetDatabasePath() & "Covers/" & nCoverOut, Imaging.ImageFormat.Jpeg)
                                            myGraphic.Dispose()
                                            MyBitmap.Dispose()


                                            ' With no scan, nvcCover stays empty and cw and ch
                                            ' stay 0. Either way, a reimported title's previous
                                            ' cover files are no longer referenced by any row, so
                                            ' the Covers sweep after the loop deletes them.
                                            ' Disposing picCover's image releases the scan file.
                                            nvcCover = NewFile
                                            If Not picCover.Image Is Nothing Then picCover.Image.Dispose()
                                            picCover.Image = Nothing
                                        End If
                                        ' -------------------------------------
                                        movieDBCommand = movieDBConnection.CreateCommand
                                        ' A title already imported with this ID is updated in
                                        ' place and keeps its intId, so rows pointing at it stay
                                        ' valid. Otherwise a new row is inserted.
                                        movieDBCommand.CommandText = "SELECT intId FROM tblTitles WHERE nvcImportId = '" & SecureSQL(txtImportId) & "'"
                                        movieDBReader = movieDBCommand.ExecuteReader

                                        Dim intTitle As Integer
                                        If movieDBReader.Read Then
                                            intTitle = movieDBReader.GetInt32(0)
                                            '  Update movie title info
                                            movieDBReader.Close()

                                            Dim dbCommand As OleDbCommand = movieDBConnection.CreateCommand
                                            ' txtOnline is 0 or 1 and is read as a Boolean. At 0
                                            ' the UPDATE leaves bitOnline and nvcFolder as they
                                            ' were; at 1 it sets both. Both forms write this run's
                                            ' GUID to nvcImportGuid, which spares the row from the
                                            ' deletion pass.
                                            If txtOnline Then
                                                dbCommand.CommandText = "UPDATE tblTitles SET nvcLocalTitle = '" & SecureSQL(txtTitle) & "', nvcOriginalTitle = '" & SecureSQL(txtOriginalTitle) & "', ntxDescription = '" & SecureSQL(txtDescription) & "', nvcDirector = '" & SecureSQL(txtCrew) & "', intDirector = " & intDirector & ", intProductionYear = " & txtYearProduction & ", datDVDRelease = " & datDVDRelease & ", intRating = " & txtRating & ", intRuntime = " & txtRuntime & ", intOfflineNumber = " & txtCollectionNumber & ", nvcImportGuid = '" & ImportGuid & "', nvcCover = '" & nvcCover & "' , intCoverWidth = " & cw & " , intCoverHeight = " & ch & ", intCertification = " & txtCertification & ", bitOnline = " & txtOnline & ", nvcFolder = '" & SecureSQL(txtFolder) & "' WHERE nvcImportId = '" & SecureSQL(txtImportId) & "'"
                                            Else
                                                dbCommand.CommandText = "UPDATE tblTitles SET nvcLocalTitle = '" & SecureSQL(txtTitle) & "', nvcOriginalTitle = '" & SecureSQL(txtOriginalTitle) & "', ntxDescription = '" & SecureSQL(txtDescription) & "', nvcDirector = '" & SecureSQL(txtCrew) & "', intDirector = " & intDirector & ", intProductionYear = " & txtYearProduction & ", datDVDRelease = " & datDVDRelease & ", intRating = " & txtRating & ", intRuntime = " & txtRuntime & ", intOfflineNumber = " & txtCollectionNumber & ", nvcImportGuid = '" & ImportGuid & "', nvcCover = '" & nvcCover & "' , intCoverWidth = " & cw & " , intCoverHeight = " & ch & ", intCertification = " & txtCertification & " WHERE nvcImportId = '" & SecureSQL(txtImportId) & "'"
                                            End If

                                            dbCommand.ExecuteNonQuery()
                                        Else
                                            movieDBReader.Close()
                                            ' Create movie title
                                            Dim dbCommand As OleDbCommand = movieDBConnection.CreateCommand
                                            ' The INSERT always writes bitOnline and nvcFolder,
                                            ' which are 0 and empty unless an existing online
                                            ' folder was found in the notes.
                                            dbCommand.CommandText = "INSERT INTO tblTitles (nvcLocalTitle, nvcOriginalTitle, ntxDescription, nvcDirector, intDirector, intProductionYear, datDVDRelease, intRating, intRuntime, intOfflineNumber, nvcImportGuid, nvcImportId, nvcCover, intCoverWidth, intCoverHeight, intCertification, bitOnline, nvcFolder) VALUES ('" & SecureSQL(txtTitle) & "', '" & SecureSQL(txtOriginalTitle) & "', '" & SecureSQL(txtDescription) & "', '" & SecureSQL(txtCrew) & "', " & intDirector & ", " & txtYearProduction & ", " & datDVDRelease & ", " & txtRating & ", " & txtRuntime & ", " & txtCollectionNumber & ", '" & ImportGuid & "', '" & SecureSQL(txtImportId) & "','" & nvcCover & "'," & cw & "," & ch & "," & txtCertification & "," & txtOnline & ",'" & SecureSQL(txtFolder) & "')"
                                            dbCommand.ExecuteNonQuery()
                                            dbCommand = movieDBConnection.CreateCommand
                                            ' The new intId is read back by import id because the
                                            ' insert returns no key. The genre and actor links
                                            ' below need it.
                                            dbCommand.CommandText = "SELECT intId FROM tblTitles WHERE nvcImportId = '" & SecureSQL(txtImportId) & "'"
                                            movieDBReader = dbCommand.ExecuteReader
                                            movieDBReader.Read()
                                            intTitle = movieDBReader.GetInt32(0)
                                            movieDBReader.Close()
                                        End If

                                        movieDBCommand = movieDBConnection.CreateCommand
                                        ' Genre links are deleted and rebuilt from the XML on
                                        ' every import, so genres dropped from the export
                                        ' disappear and repeated imports do not pile up links.
                                        movieDBCommand.CommandText = "DELETE FROM tblTitleGenre WHERE intTitle = " & intTitle
                                        movieDBCommand.ExecuteNonQuery()

                                        ' GenreName is overwritten by each Genre element. With no
                                        ' Genre elements the loop does not run, and the title ends
                                        ' up with no genre link.
                                        Dim GenreName As String = "Other"
                                        Dim Genre As XmlNodeList = DVD.SelectNodes("Genres/Genre")
                                        Dim G As XmlNode
                                        For Each G In Genre
                                            GenreName = G.InnerText
                                            movieDBCommand = movieDBConnection.CreateCommand
                                            movieDBCommand.CommandText = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(GenreName) & "'"
                                            movieDBReader = movieDBCommand.ExecuteReader
                                            Dim intGenre As Integer
                                            ' Uses the same find-or-insert pattern as
                                            ' certifications, falling back to 0 when the new row
                                            ' cannot be read back.
                                            If Not movieDBReader.Read Then
                                                movieDBReader.Close()
                                                movieDBCommand = movieDBConnection.CreateCommand
                                                movieDBCommand.CommandText = "INSERT INTO tblGenres (nvcName) VALUES ('" & SecureSQL(GenreName) & "')"
                                                movieDBCommand.ExecuteNonQuery()

                                                movieDBCommand = movieDBConnection.CreateCommand
                                                movieDBCommand.CommandText = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(GenreName) & "'"
                                                movieDBReader = movieDBCommand.ExecuteReader
                                                If Not movieDBReader.Read Then
                                                    intGenre = 0
                                                Else
                                                    intGenre = movieDBReader.GetInt32(0)
                                                End If

                                            Else
                                                intGenre = movieDBReader.GetInt32(0)
                                            End If
                                            movieDBReader.Close()
                                            ' The command is reused with new text after its reader
                                            ' is closed. One link is inserted per Genre element,
                                            ' so a genre listed twice is linked twice.
                                            movieDBCommand.CommandText = "INSERT INTO tblTitleGenre (intTitle, intGenre) VALUES (" & intTitle & ", " & intGenre & ")"
                                            movieDBCommand.ExecuteNonQuery()
                                        Next

                                        ' Remove old actor links:
                                        movieDBCommand = movieDBConnection.CreateCommand
                                        ' Actor links are rebuilt from scratch like genres. The
                                        ' actor rows themselves are kept and shared across titles.
                                        movieDBCommand.CommandText = "DELETE FROM tblTitleActor WHERE intTitle = " & intTitle
                                        movieDBCommand.ExecuteNonQuery()

                                        Dim Actors As XmlNodeList
                                        Dim Actor As XmlNode

                                        Actors = DVD.SelectNodes("Actors/Actor")

                                        For Each Actor In Actors

                                            Dim txtCharacter As String = ""
                                            Dim FirstName As XmlNode = Actor.SelectSingleNode("FirstName")
                                            Dim MiddleName As XmlNode = Actor.SelectSingleNode("MiddleName")
                                            Dim LastName As XmlNode = Actor.SelectSingleNode("LastName")
                                            Dim Role As XmlNode = Actor.SelectSingleNode("Role")
                                            If Not Role Is Nothing Then
                                                txtCharacter = Role.InnerText
                                            End If
                                            Dim intActor As Integer = 0
                                            ' Names are joined with spaces like the director's.
                                            ' When none of the three name elements exists,
                                            ' txtActor stays Nothing.
                                            Dim txtActor As String
                                            If Not FirstName Is Nothing Then
                                                txtActor = FirstName.InnerText
                                            End If
                                            If Not MiddleName Is Nothing Then
                                                txtActor = txtActor & " " & MiddleName.InnerText
                                            End If
                                            If Not LastName Is Nothing Then
                                                txtActor = txtActor & " " & LastName.InnerText
                                            End If


                                            movieDBCommand = movieDBConnection.CreateCommand
                                            movieDBCommand.CommandText = "SELECT intID, nvcImage FROM tblActors WHERE nvcName = '" & SecureSQL(txtActor) & "'"
                                            movieDBReader = movieDBCommand.ExecuteReader

                                            ' For an existing actor, the headshot is loaded only
                                            ' when the row has no image yet. The existing-director
                                            ' branch, by contrast, re-saves the headshot every
                                            ' time.
                                            If movieDBReader.Read Then
                                                intActor = movieDBReader.GetInt32(0)
                                                Dim nvcImage As String = ""
                                                If Not movieDBReader.IsDBNull(1) Then
                                                    nvcImage = movieDBReader.GetString(1)
                                                End If
                                                movieDBReader.Close()
                                                If nvcImage = "" Then
                                                    If Not picActor.Image Is Nothing Then picActor.Image.Dispose()
                                                    picActor.Image = Nothing
                                                    If File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & txtActor & ".gif") Then
                                                        picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & txtActor & ".gif")
                                                    ElseIf File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & txtActor & ".jpg") Then
                                                        picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & txtActor & ".jpg")
                                                    End If
                                                    If Not picActor.Image Is Nothing Then
                                                        Dim NewFile As String = Guid.NewGuid.ToString
                                                        picActor.Image.Save(GetDatabasePath() & "Photos/" & NewFile & ".jpg", Imaging.ImageFormat.Jpeg)
                                                        Dim Width As Integer = picActor.Image.Width, Height As Integer = picActor.Image.Height
                                                        movieDBCommand = movieDBConnection.CreateCommand
                                                        movieDBCommand.CommandText = "UPDATE tblActors SET nvcImage = '" & NewFile & "', intImageWidth = " & Width & ", intImageHeight = " & Height & " WHERE intId = " & intActor
                                                        movieDBCommand.ExecuteNonQuery()
                                                    End If
                                                End If
                                            Else
                                                movieDBReader.Close()
                                                ' --------------------------------------------------------------
                                                movieDBCommand = movieDBConnection.CreateCommand
                                                ' A new actor is inserted by name, read back for its
                                                ' id, and given a headshot if one is found. If the
                                                ' reread fails, intActor stays 0 and the link below
                                                ' uses 0.
                                                movieDBCommand.CommandText = "INSERT INTO tblActors (nvcName) VALUES ('" & SecureSQL(txtActor) & "')"
                                                movieDBCommand.ExecuteNonQuery()

                                                movieDBCommand = movieDBConnection.CreateCommand
                                                movieDBCommand.CommandText = "SELECT intID FROM tblActors WHERE nvcName = '" & SecureSQL(txtActor) & "'"
                                                movieDBReader = movieDBCommand.ExecuteReader

                                                If movieDBReader.Read Then
                                                    intActor = movieDBReader.GetInt32(0)
                                                    movieDBReader.Close()
                                                    If Not picActor.Image Is Nothing Then picActor.Image.Dispose()
                                                    picActor.Image = Nothing
                                                    If File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & txtActor & ".gif") Then
                                                        picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & txtActor & ".gif")
                                                    ElseIf File.Exists(SelectImportFolder.SelectedPath & "\HEADSHOTS\" & txtActor & ".jpg") Then
                                                        picActor.Image = Image.FromFile(SelectImportFolder.SelectedPath & "/HEADSHOTS/" & txtActor & ".jpg")
                                                    End If
                                                    If Not picActor.Image Is Nothing Then
                                                        Dim NewFile As String = Guid.NewGuid.ToString
                                                        picActor.Image.Save(GetDatabasePath() & "Photos/" & NewFile & ".jpg", Imaging.ImageFormat.Jpeg)
                                                        Dim Width As Integer = picActor.Image.Width, Height As Integer = picActor.Image.Height
                                                        movieDBCommand = movieDBConnection.CreateCommand
                                                        movieDBCommand.CommandText = "UPDATE tblActors SET nvcImage = '" & NewFile & "', intImageWidth = " & Width & ", intImageHeight = " & Height & " WHERE intId = " & intActor
                                                        movieDBCommand.ExecuteNonQuery()
                                                    End If
                                                Else
                                                    movieDBReader.Close()
                                                End If

                                                ' --------------------------------------------------------------

                                            End If

                                            ' Create actor link
                                            movieDBCommand = movieDBConnection.CreateCommand
                                            ' One link row is inserted per Actor element, carrying
                                            ' the Role text as nvcCharacter.
                                            movieDBCommand.CommandText = "INSERT INTO tblTitleActor (intTitle, intActor, nvcCharacter) VALUES (" & intTitle & ", " & intActor & ",'" & SecureSQL(txtCharacter) & "')"
                                            movieDBCommand.ExecuteNonQuery()

                                        Next

                                        ' --------------------------------------
                                    End If
                                End If
                            End If
                        End If
                    Next

                    sbpStatus.Text = LocalizationString(10495)
                    Application.DoEvents()
                    ' --------------------------------
                    ' Remove deleted items
                    movieDBCommand = movieDBConnection.CreateCommand
                    ' These are titles with a non-empty import id but a GUID other than this
                    ' run's, because the export no longer lists them or their entry was skipped.
                    ' Rows whose import id is empty or NULL never match, so titles added by hand
                    ' survive.
                    movieDBCommand.CommandText = "SELECT intId FROM tblTitles WHERE nvcImportId <> '' AND nvcImportGuid <> '" & ImportGuid & "'"
                    movieDBReader = movieDBCommand.ExecuteReader


                    ' Find cover images
                    Dim movieDBConnection2 As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
                    movieDBConnection2.Open()

                    Dim intTitle2 As Integer

                    While movieDBReader.Read
                        intTitle2 = movieDBReader.GetInt32(0)
                        Dim dbCommand As OleDbCommand = movieDBConnection2.CreateCommand
                        dbCommand.CommandText = "SELECT nvcCover FROM tblTitles WHERE intId = " & intTitle2
                        ' The title's cover GUID names up to four files, and each is deleted if
                        ' present. Errors from File.Exists and File.Delete are swallowed, so a
                        ' locked file does not stop the cleanup.
                        Dim nvcCover As String = dbCommand.ExecuteScalar
                        If Not nvcCover Is Nothing Then
                            If nvcCover <> "" Then
                                Try
                                    If File.Exists(GetDatabasePath & "Covers\" & nvcCover & ".jpg") Then
                                        File.Delete(GetDatabasePath & "Covers\" & nvcCover & ".jpg")
                                    End If
                                    If File.Exists(GetDatabasePath & "Covers\tmb" & nvcCover & ".jpg") Then
                                        File.Delete(GetDatabasePath & "Covers\tmb" & nvcCover & ".jpg")
                                    End If
                                    If File.Exists(GetDatabasePath & "Covers\onl" & nvcCover & ".jpg") Then
                                        File.Delete(GetDatabasePath & "Covers\onl" & nvcCover & ".jpg")
                                    End If
                                    If File.Exists(GetDatabasePath & "Covers\out" & nvcCover & ".jpg") Then
                                        File.Delete(GetDatabasePath & "Covers\out" & nvcCover & ".jpg")
                                    End If
                                Catch ex As Exception

                                End Try

                            End If
                        End If
                        dbCommand = movieDBConnection2.CreateCommand
                        ' Each stale title row is deleted together with its actor links.
                        dbCommand.CommandText = "DELETE FROM tblTitles WHERE intId = " & intTitle2
                        dbCommand.ExecuteNonQuery()
                        dbCommand = movieDBConnection2.CreateCommand
                        dbCommand.CommandText = "DELETE FROM tblTitleActor WHERE intTitle = " & intTitle2
                        dbCommand.ExecuteNonQuery()
                    End While
                    ' The reader must be closed before the first connection is used again for the
                    ' next statement. The second connection is closed with it.
                    movieDBReader.Close()
                    movieDBConnection2.Close()

                    sbpStatus.Text = LocalizationString(10493)
                    Application.DoEvents()
                    ' --------------------------------------
                    ' Mass deletion of Actors
                    movieDBCommand = movieDBConnection.CreateCommand()
                    ' Removes every actor link whose title no longer exists in tblTitles,
                    ' whichever way that title was removed.
                    movieDBCommand.CommandText = "DELETE FROM tblTitleActor WHERE intTitle NOT IN (SELECT DISTINCT intId FROM tblTitles)"
                    movieDBCommand.ExecuteNonQuery()
                    ' --------------------------------------
                    sbpStatus.Text = LocalizationString(10493)
                    Application.DoEvents()

                    Dim Path As String
                    Dim PathArray() As String
                    ' This sweeps every file in Covers. Each name loses its folder, its extension
                    ' and a leading tmb, onl or out, and the file is deleted when no title has
                    ' that GUID in nvcCover. For example, onlABC.jpg becomes onlABC, then ABC, and
                    ' is kept only if some row has nvcCover = 'ABC'.
                    PathArray = Directory.GetFiles(GetDatabasePath() & "Covers")
                    For Each Path In PathArray
                        ' The file name starts after the last directory separator. For
                        ' ...\Covers\tmbABC.jpg, InStrRev finds the last backslash and Right keeps
                        ' tmbABC.jpg; the next line cuts at the last dot.
                        Dim strCoverName As String = Strings.Right(Path, Len(Path) - InStrRev(Path, IO.Path.DirectorySeparatorChar, -1, CompareMethod.Binary))
                        strCoverName = Strings.Left(strCoverName, InStrRev(strCoverName, ".", -1, CompareMethod.Binary) - 1)
                        If Strings.Left(strCoverName, 3) = "tmb" Or Strings.Left(strCoverName, 3) = "onl" Or Strings.Left(strCoverName, 3) = "out" Then
                            strCoverName = Strings.Right(strCoverName, Len(strCoverName) - 3)
                        End If
                        movieDBCommand = movieDBConnection.CreateCommand
                        movieDBCommand.CommandText = "SELECT intID FROM tblTitles WHERE nvcCover = '" & SecureSQL(strCoverName) & "'"
                        movieDBReader = movieDBCommand.ExecuteReader
                        If Not movieDBReader.Read Then
                            File.Delete(Path)
                        End If
                        movieDBReader.Close()
                    Next

                    ' The main connection is closed only after the sweep, since every lookup above
                    ' runs on it.
                    movieDBConnection.Close()

                    SetAmountReached()

                    ' Online folders that were not found are reported once here, after all rows
                    ' are written.
                    If ErrMessage <> "" Then
                        MsgBox(LocalizationString(10487) & " " & vbCrLf & ErrMessage)
                    End If
                    sbpStatus.Text = LocalizationString(10488)
                    Application.DoEvents()

                Else
                    MsgBox(LocalizationString(10489))
                End If
            End If
        End If
        ' The config is saved on every path through the handler, including cancelled dialogs, so
        ' the paths chosen so far are preselected next time.
        ConfigurationFile.Save(GetInstallPath() & "mymovies.exe.config")

        ' The movie list is reloaded so imported titles appear, and its selection is cleared.
        PopulateCmbMovies()
        cmbMovies.SelectedIndex = -1

    End Sub

End Class
