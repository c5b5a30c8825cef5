' Refreshes one title already stored in the collection database from a data provider and rewrites
' its record. Start opens an ADODB connection and recordset, runs the title retrieval on a
' separate loader thread while copying the provider's progress text, and then reads the returned
' XML for text fields, numbers, certification, trailer, director, release date and front cover.
' Directors and actors not yet in the database are fetched from the provider as persons, stored
' with a GUID-named headshot, and then looked up again by name to get their new ids. The title's
' genre and actor links are deleted and rebuilt around the UPDATE of tblTitles. Progress text and
' outcome are written to strProcessDescription, bolFinished and bolFailed, and each Exit Sub path
' and the normal end set bolFinished.
Imports System.ComponentModel
Imports System.Xml
Imports System.Threading
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Drawing
Imports System.Drawing.Image

''' <summary>
''' The worker that updates a title of the collection from its data provider.
''' </summary>

Partial Public Class collection

#Region "Update Title"

    ''' <summary>
    ''' Contains the arguments of the thread that updates a title.
    ''' </summary>
    Partial Private Class UpdateTitleThreadArguments

        ''' <summary>
        ''' Runs the thread.
        ''' </summary>
        Public Sub Start()
            ' Both are late-bound COM objects, so every Open, Execute and Fields call below is
            ' resolved at run time.
            Dim DBConnection, DBRecords As Object
            Dim XmlDoc As XmlDocument

            ' Without a connection or a recordset the job ends here, finished and failed.
            Try
                ' CreateObject fails when the ADODB COM classes are not registered on the machine.
                DBConnection = CreateObject("ADODB.Connection")
            Catch Ex As Exception
                strProcessDescription = LocalizationStringShared(10505, "")
                bolFinished = True
                bolFailed = True
                Exit Sub
            End Try

            Try
                ' The database file mymovies.mdb sits directly in the folder returned by
                ' GetDatabasePath, so that path must already end with a separator.
                DBConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb")
            Catch Ex As Exception
                strProcessDescription = LocalizationStringShared(10505, "")
                bolFinished = True
                bolFailed = True
                Exit Sub
            End Try

            Try
                ' The connection is already open at this point, so this failure path closes it
                ' before leaving.
                DBRecords = CreateObject("ADODB.Recordset")
            Catch Ex As Exception
                strProcessDescription = LocalizationStringShared(10465, "")
                bolFinished = True
                bolFailed = True
                DBConnection.Close()
                Exit Sub
            End Try

            'Laden der Daten
            strProcessDescription = LocalizationStringShared(10467, "")
            ' The loader gets the same provider and title identifier and leaves its XML result in
            ' xmlDocument, which is read only after the thread has been joined.
            Dim LoadThreadArgs As New LoadDataThreadArguments()
            LoadThreadArgs.objDataProvider = objDataProvider
            LoadThreadArgs.strIdentifier = strIdentifier
            ' The flag is reset before the thread starts, so a value left over from an earlier run
            ' cannot end the wait loop at once.
            objDataProvider.ProcessCompleted = False
            ' Temporary files go to a Temp folder under the install path; the trailing separator
            ' lets the provider append file names directly.
            objDataProvider.TemporaryStorage = GetInstallPath() & "Temp" & IO.Path.DirectorySeparatorChar
            Dim LoadThread As New System.Threading.Thread(AddressOf LoadThreadArgs.Start)

            LoadThread.Start()

            ' Polls every 100 ms and shows the provider's own step description after a fixed
            ' localized prefix, so progress stays visible while this thread waits.
            While Not objDataProvider.ProcessCompleted
                strProcessDescription = LocalizationStringShared(10468, "") & objDataProvider.CurrentProcessDescription
                Thread.Sleep(100)
            End While
            ' The provider reports completion just before RetrieveTitle returns, so the loader is
            ' waited for until it has stored the result.
            LoadThread.Join()

            strProcessDescription = LocalizationStringShared(10468, "") & objDataProvider.CurrentProcessDescription

            ' Nothing here means the provider returned no document, which is handled by the outer
            ' Else below.
            XmlDoc = LoadThreadArgs.xmlDocument

            If Not XmlDoc Is Nothing Then

                Dim xmlTitle As XmlNode

                ' The document must have a root element named Title; without it the inner Else
                ' releases the title and ends the job failed.
                xmlTitle = XmlDoc.SelectSingleNode("Title")

                If Not xmlTitle Is Nothing Then

                    Dim strLocalTitle, strOriginalTitle, strTagLine, strDescription As String
                    Dim intProductionYear, intRating, intRuntime As Integer
                    Dim nodCertification As XmlNode
                    Dim strCertification, strCertificationClause As String
                    Dim strActor As String
                    Dim xmlTrailers As XmlNodeList
                    Dim nodTrailer As XmlNode
                    Dim strTrailerUrl As String

                    ' These four child elements are read without a check, so each is expected in
                    ' every Title document.
                    strLocalTitle = xmlTitle.SelectSingleNode("Title").InnerText
                    strOriginalTitle = xmlTitle.SelectSingleNode("OriginalTitle").InnerText
                    strTagLine = xmlTitle.SelectSingleNode("TagLine").InnerText
                    strDescription = xmlTitle.SelectSingleNode("Description").InnerText
                    ' Defaults stay in place when a node is missing (a null reference) or its text
                    ' is not an integer, so a missing year stores 0 and a missing running time or
                    ' rating stores -1.
                    intProductionYear = 0
                    Try
                        intProductionYear = CInt(xmlTitle.SelectSingleNode("ProductionYear").InnerText)
                    Catch Exc As Exception
                    End Try
                    intRuntime = -1
                    Try
                        intRuntime = CInt(xmlTitle.SelectSingleNode("RunningTime").InnerText)
                    Catch Exc As Exception
                    End Try

                    intRating = -1
                    Try
                        intRating = CInt(xmlTitle.SelectSingleNode("Rating").InnerText)
                    Catch Exc As Exception
                    End Try

                    ' Without an MPAARating node the title is filed as Unrated with an empty
                    ' clause; that name is then looked up in tblCertifications like any other.
                    strCertification = "Unrated"
                    strCertificationClause = ""
                    nodCertification = xmlTitle.SelectSingleNode("MPAARating")
                    If Not nodCertification Is Nothing Then
                        strCertification = nodCertification.SelectSingleNode("Value").InnerText
                        strCertificationClause = nodCertification.SelectSingleNode("Description").InnerText
                    End If

                    strTrailerUrl = ""
                    ' Only a trailer whose Name equals one fixed string is kept; if several match,
                    ' the last one in document order wins, and with none the URL stays empty.
                    xmlTrailers = xmlTitle.SelectNodes("Trailers/Trailer")

                    For Each nodTrailer In xmlTrailers
                        If nodTrailer.SelectSingleNode("Name").InnerText = "Videodetective.com 56 kbps" Then
                            strTrailerUrl = nodTrailer.SelectSingleNode("StreamUrl").InnerText
                        End If
                    Next nodTrailer

                    'Rating
                    Dim sqlSelect As String

                    ' This is the first Open on the recordset, so no Close is needed here; each
                    ' later query closes it first, since an ADO recordset cannot be reopened while
                    ' open.
                    sqlSelect = "SELECT intID FROM tblCertifications WHERE nvcName = '" & SecureSQL(strCertification) & "'"

                    DBRecords.Open(sqlSelect, DBConnection)

                    Dim intCertificationID As Integer

                    ' An unknown certification name stores id 0 instead of adding a row.
                    If DBRecords.EOF Then
                        intCertificationID = 0
                    Else
                        intCertificationID = CType(DBRecords.Fields("intID").Value, Integer)
                    End If

                    Dim intDirector, intActor As Integer
                    Dim strDirector As String

                    intDirector = 0
                    strDirector = ""
                    'Regisseure hinzufügen.
                    Dim nodXmlNode As XmlNode
                    Dim strName As String

                    ' Only the first Person with the Director role is used; a title without one
                    ' keeps director id 0 and an empty director name.
                    nodXmlNode = xmlTitle.SelectSingleNode("Persons/Person[@Role = 'Director']")

                    If Not nodXmlNode Is Nothing Then

                        strName = GetNodeAttribute(nodXmlNode, "Name", "")
                        strDirector = strName

                        sqlSelect = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(strName) & "'"

                        DBRecords.Close()
                        DBRecords.Open(sqlSelect, DBConnection)

                        ' Directors are matched by name only; a new row is inserted just when no
                        ' row with that name exists yet.
                        If DBRecords.EOF Then

                            ' This local shadows the title identifier field inside the block, so
                            ' here it holds the person's identifier and the field is used again
                            ' after the block ends.
                            Dim strIdentifier As String
                            strIdentifier = GetNodeAttribute(nodXmlNode, "Identifier", "")

                            strProcessDescription = LocalizationStringShared(10461, "") & " '" & strName & "'."

                            Dim xmlPerson As XmlDocument
                            ' The person document may be Nothing, in which case the director is
                            ' stored with no photo, zero size and an empty biography.
                            xmlPerson = objDataProvider.RetrievePerson(strIdentifier)
                            Dim strPhoto As String
                            Dim strBiography As String

                            strPhoto = ""
                            Dim intPhotoWidth, intPhotoHeight As Integer

                            intPhotoWidth = 0
                            intPhotoHeight = 0

                            strBiography = ""

                            If Not xmlPerson Is Nothing Then

                                Dim xmlHeadshot As XmlNode
                                xmlHeadshot = xmlPerson.SelectSingleNode("Person/Images/Image[@Type = 'Headshot']")

                                If Not xmlHeadshot Is Nothing Then
                                    ' Bild laden
                                    Dim imgHeadshot As Image
                                    ' The headshot is read from the local file path in its
                                    ' Location node and copied as a JPEG under a new GUID name in
                                    ' the Photos folder beside the database.
                                    imgHeadshot = Image.FromFile(xmlHeadshot.SelectSingleNode("Location").InnerText)

                                    ' zufälligen Filenamen erzeugen
                                    strPhoto = System.Guid.NewGuid().ToString()

                                    ' und Bild abspeichern
                                    imgHeadshot.Save(GetDatabasePath() & "Photos/" & strPhoto & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)

                                    ' Bild darf niemals verschoben werden

                                    intPhotoWidth = imgHeadshot.Width
                                    intPhotoHeight = imgHeadshot.Height

                                    ' Disposing releases the file that Image.FromFile keeps open;
                                    ' the width and height are read before that.
                                    imgHeadshot.Dispose()
                                End If

                                If Not xmlPerson.SelectSingleNode("Person/Biography") Is Nothing Then
                                    strBiography = xmlPerson.SelectSingleNode("Person/Biography").InnerText
                                End If
                            End If

                            strProcessDescription = LocalizationStringShared(10463, "") & " '" & strName & "'."

                            ' Each RetrievePerson is paired with a ReleasePerson for the same
                            ' identifier once its data has been copied.
                            objDataProvider.ReleasePerson(strIdentifier)

                            'Regisseur eintragen
                            Dim strSql As String
                            ' Text values pass through SecureSQL while the numeric width and
                            ' height are concatenated as they are; the provider name and person
                            ' identifier are stored for later lookups.
                            strSql = "INSERT INTO tblDirectors (nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography, nvcDataProvider, nvcDataProviderId) VALUES ('" & SecureSQL(strName) & "', '" & SecureSQL(strPhoto) & "', " & intPhotoWidth & ", " & intPhotoHeight & ",'" & SecureSQL(strBiography) & "', '" & SecureSQL(objDataProvider.ProviderName) & "', '" & SecureSQL(strIdentifier) & "')"
                            DBConnection.Execute(strSql)

                            ' The new id is not returned by the INSERT, so it is read back by the
                            ' same name; if that still finds nothing the director id stays 0.
                            sqlSelect = "SELECT intID FROM tblDirectors WHERE nvcName = '" & SecureSQL(strName) & "'"
                            DBRecords.Close()
                            DBRecords.Open(sqlSelect, DBConnection)
                            If DBRecords.EOF Then
                                intDirector = 0
                            Else
                                intDirector = CInt(DBRecords.Fields("intID").Value)
                            End If

                        Else
                            ' An existing director row is reused as it is, without fetching the
                            ' person again.
                            intDirector = CInt(DBRecords.Fields("intID").Value)
                        End If
                    End If

                    Dim strReleaseDate As String

                    ' A ReleaseDate node is required; an empty one stores NULL in datDVDRelease.
                    strReleaseDate = xmlTitle.SelectSingleNode("ReleaseDate").InnerText

                    If strReleaseDate <> "" Then
                        ' The date is written as a delimited Jet literal, so for example
                        ' 2004-03-15 becomes #2004-03-15#; text CDate cannot parse raises an
                        ' exception here.
                        strReleaseDate = "#" & CDate(strReleaseDate).ToString("yyyy-MM-dd") & "#"
                    Else
                        strReleaseDate = "NULL"
                    End If

                    Dim strCover As String
                    strCover = ""

                    Dim intCoverWidth, intCoverHeight As Integer
                    intCoverWidth = 0
                    intCoverHeight = 0

                    ' abfragen, ob Nodeobjekt NULL ist


                    Dim xmlImage As XmlNode
                    ' Without a FrontCover image the title is saved with an empty cover name and
                    ' size 0 by 0.
                    xmlImage = xmlTitle.SelectSingleNode("Images/Image[@Type = 'FrontCover']")
                    If Not xmlImage Is Nothing Then

                        Dim imgCover As Image
                        imgCover = Image.FromFile(xmlImage.SelectSingleNode("Location").InnerText)

                        ' Bild umkopieren
                        strCover = System.Guid.NewGuid().ToString()

                        ' Bildgröße auslesen
                        intCoverWidth = imgCover.Width
                        intCoverHeight = imgCover.Height

                        ' The cover goes to SaveTitleImages under its GUID name; only that name
                        ' and the measured size are written to the title row.
                        SaveTitleImages(strCover, imgCover)

                        imgCover.Dispose()

                    End If

                    'Akteure und Genres aufräumen
                    Dim strUpdateSql As String

                    ' Genre and actor links are removed first so that rebuilding them after the
                    ' UPDATE does not duplicate rows from an earlier run.
                    strUpdateSql = "DELETE FROM tblTitleGenre WHERE intTitle = " & intTitleId
                    DBConnection.Execute(strUpdateSql)

                    strUpdateSql = "DELETE FROM tblTitleActor WHERE intTitle = " & intTitleId
                    DBConnection.Execute(strUpdateSql)

                    'Jetzt wird das Update selbst durchgeführt.
                    Try

                        ' Text columns are cut to 255 characters with Left, so a 300-character tag
                        ' line keeps its first 255; the description is not cut, and the cover GUID
                        ' is inserted without SecureSQL.
                        strUpdateSql = "UPDATE tblTitles SET nvcLocalTitle = '" & SecureSQL(Left(strLocalTitle, 255)) _
                                & "', nvcOriginalTitle = '" & SecureSQL(Left(strOriginalTitle, 255)) _
                                & "', ntxDescription = '" & SecureSQL(strDescription) _
                                & "', nvcDirector = '" & SecureSQL(Left(strDirector, 255)) _
                                & "', intDirector = " & intDirector _
                                & ", intProductionYear = " & intProductionYear _
                                & ", datDVDRelease = " & strReleaseDate _
                                & ", intRating = " & intRating _
                                & ", intRuntime = " & intRuntime _
                                & ", nvcCover = '" & strCover & "'" _
                                & ", intCoverWidth = " & intCoverWidth _
                                & ", intCoverHeight = " & intCoverHeight _
                                & ", nvcTrailerUrl = '" & SecureSQL(Left(strTrailerUrl, 255)) _
                                & "', nvcTagLine = '" & SecureSQL(Left(strTagLine, 255)) _
                                & "', intCertification = " & intCertificationID _
                                & ", nvcCertificationCause = '" & SecureSQL(Left(strCertificationClause, 255)) _
                                & "', nvcDataProvider = '" & SecureSQL(objDataProvider.ProviderName) & "', nvcDataProviderId = '" & SecureSQL(strIdentifier) & "' WHERE intId = " & intTitleId
                        DBConnection.Execute(strUpdateSql)
                    Catch excError As Exception
                        ' On a failed UPDATE the exception message is shown, the database is
                        ' closed, the title released, and the job ends finished and failed.
                        bolFailed = True
                        strProcessDescription = "Fail: " & excError.Message
                        DBRecords.Close()
                        DBConnection.Close()
                        Try
                            objDataProvider.ReleaseTitle(strIdentifier)
                        Catch excRelease As Exception
                        End Try
                        bolFinished = True
                        Exit Sub
                    End Try

                    'ID eines Titels holen
                    Dim sqlSelectedTitleId As String

                    ' Checks that a row with this id exists; when none does, no genre or actor
                    ' links are added and the job still ends as successful.
                    sqlSelectedTitleId = "SELECT intID FROM tblTitles WHERE intID = " & intTitleId
                    DBRecords.Close()
                    DBRecords.Open(sqlSelectedTitleId, DBConnection)

                    If Not DBRecords.EOF Then

                        Dim intSelectedTitleId As Integer
                        intSelectedTitleId = CInt(DBRecords.Fields("intID").Value)

                        'Genres anhängen
                        Dim xmlGenres As XmlNodeList
                        Dim nodGenre As XmlNode
                        xmlGenres = xmlTitle.SelectNodes("Genres/Genre")
                        For Each nodGenre In xmlGenres
                            Dim strGenre As String
                            strGenre = nodGenre.InnerText
                            ' The known genre names in aryGenres are copied into an ArrayList only
                            ' to use Contains; provider genres outside that set are skipped.
                            Dim alstGenres As New ArrayList(aryGenres)

                            ' A genre must appear both in aryGenres and in tblGenres to be linked;
                            ' neither check adds a new genre.
                            If alstGenres.Contains(strGenre) Then

                                'Genre aus der Datenbank heraussuchen, damit man eine ID kriegt
                                Dim sqlGenres As String
                                sqlGenres = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(strGenre) & "'"

                                DBRecords.Close()
                                DBRecords.Open(sqlGenres, DBConnection)

                                'Prüfen, ob Genre bereits bekannt ist
                                If Not DBRecords.EOF Then

                                    Dim intGenre As Integer
                                    intGenre = CInt(DBRecords.Fields("intID").Value)

                                    'Datensätze in tblTitleGenre einfügen
                                    Dim strGenreSql As String

                                    ' Both ids are integers, so they are concatenated without
                                    ' quoting.
                                    strGenreSql = "INSERT INTO tblTitleGenre (intTitle, intGenre) VALUES (" & intSelectedTitleId & ", " & intGenre & ")"
                                    DBConnection.Execute(strGenreSql)

                                End If 'If Not DBRecords.EOF Then end
                            End If 'If alstGenres.Contains(strGenre) Then end
                        Next nodGenre

                        'Akteure anhängen
                        Dim xmlActors As XmlNodeList
                        Dim nodActor As XmlNode
                        ' Unlike directors, every Person with the Actor role is processed, each
                        ' needing a Character child element.
                        xmlActors = xmlTitle.SelectNodes("Persons/Person[@Role = 'Actor']")

                        For Each nodActor In xmlActors
                            strActor = GetNodeAttribute(nodActor, "Name", "")
                            Dim strCharacter As String
                            strCharacter = nodActor.SelectSingleNode("Character").InnerText

                            sqlSelect = "SELECT intID FROM tblActors WHERE nvcName = '" & SecureSQL(strActor) & "'"

                            'Prüfen, ob ActorID bereits bekannt ist, das sollte nicht der Fall sein
                            DBRecords.Close()
                            DBRecords.Open(sqlSelect, DBConnection)
                            ' Actors follow the same steps as directors: match by name, and when
                            ' absent fetch the person, save any headshot, insert and read the new
                            ' id back.
                            If DBRecords.EOF Then

                                ' Shadows the title identifier field as in the director block; the
                                ' title identifier is used again for the final ReleaseTitle.
                                Dim strIdentifier As String
                                strIdentifier = GetNodeAttribute(nodActor, "Identifier", "")

                                strProcessDescription = LocalizationStringShared(10460, "") & " '" & strActor & "'."

                                Dim xmlPerson As XmlDocument
                                xmlPerson = objDataProvider.RetrievePerson(strIdentifier)
                                Dim strPhoto As String
                                Dim strBiography As String

                                strPhoto = ""
                                Dim intPhotoWidth, intPhotoHeight As Integer

                                intPhotoWidth = 0
                                intPhotoHeight = 0

                                strBiography = ""

                                If Not xmlPerson Is Nothing Then

                                    Dim xmlHeadshot As XmlNode
                                    xmlHeadshot = xmlPerson.SelectSingleNode("Person/Images/Image[@Type = 'Headshot']")

                                    If Not xmlHeadshot Is Nothing Then
                                        ' Bild laden
                                        Dim imgHeadshot As Image
                                        imgHeadshot = Image.FromFile(xmlHeadshot.SelectSingleNode("Location").InnerText)

                                        ' zufälligen Filenamen erzeugen
                                        strPhoto = System.Guid.NewGuid().ToString()

                                        ' und Bild abspeichern
                                        imgHeadshot.Save(GetDatabasePath() & "Photos/" & strPhoto & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)

                                        ' Bild nicht verschieben

                                        intPhotoWidth = imgHeadshot.Width
                                        intPhotoHeight = imgHeadshot.Height

                                        imgHeadshot.Dispose()
                                    End If

                                    If Not xmlPerson.SelectSingleNode("Person/Biography") Is Nothing Then
                                        strBiography = xmlPerson.SelectSingleNode("Person/Biography").InnerText
                                    End If
                                End If

                                strProcessDescription = LocalizationStringShared(10462, "") & " '" & strActor & "'."

                                ' The person is released after its photo and biography have been
                                ' copied and before the actor row is inserted.
                                objDataProvider.ReleasePerson(strIdentifier)

                                Dim strSql As String
                                strSql = "INSERT INTO tblActors (nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography, nvcDataProvider, nvcDataProviderId) VALUES ('" & SecureSQL(strActor) & "', '" & SecureSQL(strPhoto) & "', " & intPhotoWidth & ", " & intPhotoHeight & ",'" & SecureSQL(strBiography) & "', '" & SecureSQL(objDataProvider.ProviderName) & "', '" & SecureSQL(strIdentifier) & "')"
                                DBConnection.Execute(strSql)

                                sqlSelect = "SELECT intID FROM tblActors WHERE nvcName = '" & SecureSQL(strActor) & "'"
                                DBRecords.Close()
                                DBRecords.Open(sqlSelect, DBConnection)
                                If DBRecords.EOF Then
                                    intActor = 0
                                Else
                                    intActor = CInt(DBRecords.Fields("intID").Value)
                                End If
                            Else
                                intActor = CInt(DBRecords.Fields("intID").Value)
                            End If

                            ' An id of 0 means the read-back after the INSERT found no row, so no
                            ' link is written for that actor.
                            If intActor <> 0 Then

                                Dim strActorSql As String
                                strActorSql = "INSERT INTO tblTitleActor (intTitle, intActor, nvcCharacter) VALUES (" & intSelectedTitleId & "," & intActor & ",'" & SecureSQL(strCharacter) & "')"
                                DBConnection.Execute(strActorSql)
                            End If
                        Next nodActor
                    End If
                Else
                    ' Reached when the XML has no Title root; errors from ReleaseTitle are ignored
                    ' here so the job can still be marked finished and failed.
                    DBConnection.Close()
                    strProcessDescription = LocalizationStringShared(10464, "")
                    Try
                        objDataProvider.ReleaseTitle(strIdentifier)
                    Catch excError As Exception
                    End Try
                    strProcessDescription = LocalizationStringShared(10505, "")
                    bolFinished = True
                    bolFailed = True
                    Exit Sub
                End If
            Else
                ' Reached when the loader returned no XML document; the cleanup matches the branch
                ' above.
                DBConnection.Close()
                strProcessDescription = LocalizationStringShared(10464, "")
                Try
                    objDataProvider.ReleaseTitle(strIdentifier)
                Catch excError As Exception
                End Try
                strProcessDescription = LocalizationStringShared(10505, "")
                bolFinished = True
                bolFailed = True
                Exit Sub
            End If

            ' The normal path releases the title, closes the connection, and only then sets the
            ' flags to finished and not failed.
            strProcessDescription = LocalizationStringShared(10464, "")

            objDataProvider.ReleaseTitle(strIdentifier)

            DBConnection.Close()

            strProcessDescription = LocalizationStringShared(10506, "")
            bolFinished = True

            bolFailed = False

        End Sub

    End Class

#End Region


End Class
