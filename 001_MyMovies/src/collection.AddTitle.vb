' Adds one title to the local Jet database from a data provider. It opens the database through
' ADO, then starts a loader thread that fetches the title XML while this method polls the provider
' and reports progress. It then parses the XML and inserts the title row, adding any new director
' or actors (with headshots and biographies fetched from the provider) and linking genres and
' actors to the new title. Progress and outcome are published in strProcessDescription,
' bolFinished and bolFailed for another thread to poll. The provider's ReleaseTitle is called once
' the title data has been used or found unusable.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Management
Imports System.Threading

Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.Win32

Partial Public Class collection
	
	Partial Private Class AddTitleThreadArguments
		''' <summary>
		''' Reads objDataProvider, strIdentifier, strFolder, bolOnline and intDiscNumber from the
		''' instance, so these must be set before Start runs; it returns nothing and signals
		''' completion only through the status fields.
		''' </summary>
		Public Sub Start()
            ' Declared as Object and created from ProgIDs, so every call on them is late-bound;
            ' this compiles only because Option Strict is Off at the top of the file.
            Dim cnnConnection, rstRecordset As Object
			Dim objLoadLocalTitleInformation As LoadDataThreadArguments
			Dim oThread As Threading.Thread
            Dim xmlTitle As XmlDocument

            Try
                ' The data source is GetDatabasePath followed directly by the file name, so that
                ' path must already end with a separator.
                cnnConnection = CreateObject("ADODB.Connection")
                'Open the database
                cnnConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & collection.GetDatabasePath & "mymovies.mdb")
            Catch ex As Exception
                ' The status text and both flags are set together, so a caller that sees
                ' bolFinished can read bolFailed and the last message right away. Without a
                ' database or a recordset the job ends here.
                strProcessDescription = collection.LocalizationStringShared(10465)
                bolFinished = True
                bolFailed = True
                Exit Sub
            End Try

            Try
                ' This one recordset serves every query below, and each later query closes it
                ' first, because ADO raises an error when Open is called on a recordset that is
                ' already open.
                rstRecordset = CreateObject("ADODB.Recordset")
            Catch ex As Exception
                'Couldn't create the recordset object
                strProcessDescription = collection.LocalizationStringShared(10465)
                bolFinished = True
                bolFailed = True
                ' The connection opened in the previous step is closed here, since this exit
                ' happens after it succeeded.
                cnnConnection.Close()
                Exit Sub
            End Try

            strProcessDescription = collection.LocalizationStringShared(10467)
			' The loader receives the same provider and identifier; its xmlDocument is read only
			' after the thread has been joined.
			objLoadLocalTitleInformation = New LoadDataThreadArguments
            objLoadLocalTitleInformation.objDataProvider = objDataProvider
			objLoadLocalTitleInformation.strIdentifier = strIdentifier

            ' ProcessCompleted is cleared before the thread starts, so a True left from an earlier
            ' run can't end the polling loop at once; TemporaryStorage is the Temp folder under
            ' the install path, ending in a separator.
            objDataProvider.ProcessCompleted = False
            objDataProvider.TemporaryStorage = collection.GetInstallPath & "Temp" & IO.Path.DirectorySeparatorChar
			oThread = New Thread(AddressOf objLoadLocalTitleInformation.Start)
			oThread.Start()

			' Polls every 100 ms, prefixing the provider's current description with string 10468
			' so the caller sees live progress; there is no timeout, so the loop runs until the
			' provider sets ProcessCompleted.
			Do While objDataProvider.ProcessCompleted = False
                strProcessDescription = collection.LocalizationStringShared(10468) & objDataProvider.CurrentProcessDescription
				Thread.Sleep(100)
			Loop
            ' The provider reports completion just before RetrieveTitle returns, so the loader is
            ' waited for until it has stored the result.
            oThread.Join()
            ' Refreshed once more after the join, so the last description the provider wrote is
            ' shown.
            strProcessDescription = collection.LocalizationStringShared(10468) & objDataProvider.CurrentProcessDescription

            Dim xmlNode As XmlNode, xmlNodes As XmlNodeList, xmlChildNode As XmlNode
            Dim strSQL, strTitle, strOriginalTitle, strTagLine, strDescription, strDirector, strTrailerUrl As String
            Dim strReleaseDate, strMPAARating, strMPAARatingDescription As String, intDirector, intProductionYear, intMPAARating As Integer, intRunningTime As Integer, intCertificationId As Integer
            'Let's see if we have the information by now...
            ' The loader may leave this as Nothing, which takes the failure branch at the end.
            xmlTitle = objLoadLocalTitleInformation.xmlDocument
            Try
                If xmlTitle Is Nothing = False Then
                    xmlNode = xmlTitle.SelectSingleNode("Title")
                    If xmlNode Is Nothing = False Then
                        ' Title, OriginalTitle, TagLine and Description are required: a missing
                        ' element makes SelectSingleNode return Nothing, and reading InnerText
                        ' then throws into the outer Catch.
                        strTitle = xmlNode.SelectSingleNode("Title").InnerText
                        strOriginalTitle = xmlNode.SelectSingleNode("OriginalTitle").InnerText
                        strTagLine = xmlNode.SelectSingleNode("TagLine").InnerText
                        strDescription = xmlNode.SelectSingleNode("Description").InnerText
                        ' The three numeric fields are optional: InnerText is converted implicitly
                        ' to Integer, and a missing element or unconvertible text throws inside
                        ' the one-line Try and keeps the default, e.g. RunningTime "118" gives 118
                        ' while an empty element leaves -1.
                        intProductionYear = 0
                        Try : intProductionYear = xmlNode.SelectSingleNode("ProductionYear").InnerText : Catch excError As Exception : End Try
                        intRunningTime = -1
                        Try : intRunningTime = xmlNode.SelectSingleNode("RunningTime").InnerText : Catch excError As Exception : End Try
                        intMPAARating = -1
                        Try : intMPAARating = xmlNode.SelectSingleNode("Rating").InnerText : Catch excError As Exception : End Try
                        ' Without an MPAARating element the certification name is "Unrated" with
                        ' no description; when the element exists, both its Value and Description
                        ' children are required.
                        strMPAARating = "Unrated"
                        strMPAARatingDescription = ""
                        xmlChildNode = xmlNode.SelectSingleNode("MPAARating")
                        If xmlChildNode Is Nothing = False Then
                            strMPAARating = xmlChildNode.SelectSingleNode("Value").InnerText
                            strMPAARatingDescription = xmlChildNode.SelectSingleNode("Description").InnerText
                        End If
                        ' Only trailers whose Name equals this exact text are used; with several
                        ' matches the last one wins, and with none the URL stays empty.
                        strTrailerUrl = ""
                        xmlNodes = xmlNode.SelectNodes("Trailers/Trailer")
                        For Each xmlChildNode In xmlNodes
                            If xmlChildNode.SelectSingleNode("Name").InnerText = "Videodetective.com 56 kbps" Then
                                strTrailerUrl = xmlChildNode.SelectSingleNode("StreamUrl").InnerText
                            End If
                        Next

                        'Get the certification id
                        strSQL = "SELECT intID FROM tblCertifications WHERE nvcName = '" & collection.SecureSQL(strMPAARating) & "'"
                        ' The certification name is looked up in tblCertifications, giving 0 when
                        ' no row has that name.
                        rstRecordset.Open(strSQL, cnnConnection)
                        If rstRecordset.EOF Then
                            intCertificationId = 0
                        Else
                            intCertificationId = rstRecordset.Fields("intID").Value
                        End If

                        'Add the director to the collection if it was not yet present
                        intDirector = 0
                        strDirector = ""
                        xmlChildNode = xmlNode.SelectSingleNode("Persons/Person[@Role = 'Director']")
                        If xmlChildNode Is Nothing = False Then
                            Dim strActualDirector As String = collection.GetNodeAttribute(xmlChildNode, "Name", "")
                            strDirector = strActualDirector
                            strSQL = "SELECT intID FROM tblDirectors WHERE nvcName = '" & collection.SecureSQL(strActualDirector) & "'"
                            ' Closing is needed because the recordset is still open from the
                            ' certification lookup.
                            rstRecordset.Close()
                            rstRecordset.Open(strSQL, cnnConnection)
                            If rstRecordset.EOF Then
                                'We need to add the director, retrieve the necesary data and add it
                                Dim strRemoteDirectorIdentifier As String = collection.GetNodeAttribute(xmlChildNode, "Identifier", "")
                                strProcessDescription = collection.LocalizationStringShared(10461) & " '" & strActualDirector & "'."
                                Dim xmlDirector As XmlDocument
                                ' Person details are requested from the provider only for a
                                ' director not yet stored, and the person is released once its
                                ' data has been read.
                                xmlDirector = objDataProvider.RetrievePerson(strRemoteDirectorIdentifier)
                                Dim imgImage As System.Drawing.Image, strImagePath As String, strImageIdentifier As String
                                Dim intImageWidth As Integer, intImageHeight As Integer, strBiography As String
                                strImagePath = ""
                                intImageWidth = 0
                                intImageHeight = 0
                                strBiography = ""
                                ' Without a person document, or without a headshot or biography in
                                ' it, the director row is stored with an empty image name, zero
                                ' size and an empty biography.
                                If xmlDirector Is Nothing = False Then
                                    xmlChildNode = xmlDirector.SelectSingleNode("Person/Images/Image[@Type = 'Headshot']")
                                    If xmlChildNode Is Nothing = False Then
                                        ' Location is read as a file path; the image is saved
                                        ' again as JPEG under the Photos folder, named by a new
                                        ' GUID, and only the GUID (no folder or extension) is
                                        ' stored as nvcImage.
                                        imgImage = System.Drawing.Image.FromFile(xmlChildNode.SelectSingleNode("Location").InnerText)
                                        strImageIdentifier = Guid.NewGuid.ToString
                                        strImagePath = strImageIdentifier
                                        imgImage.Save(collection.GetDatabasePath & "Photos/" & strImagePath & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                                        intImageWidth = imgImage.Width
                                        intImageHeight = imgImage.Height
                                        imgImage.Dispose()
                                    End If
                                    If xmlDirector.SelectSingleNode("Person/Biography") Is Nothing = False Then
                                        strBiography = xmlDirector.SelectSingleNode("Person/Biography").InnerText
                                    End If
                                End If
                                strProcessDescription = collection.LocalizationStringShared(10463) & " '" & strActualDirector & "'."
                                objDataProvider.ReleasePerson(strRemoteDirectorIdentifier)
                                ' The provider's name and the person's remote identifier are
                                ' stored with the row, and every text value goes through SecureSQL
                                ' before being placed between quotes.
                                strSQL = "INSERT INTO tblDirectors (nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography, nvcDataProvider, nvcDataProviderId) VALUES ('" & collection.SecureSQL(strActualDirector) & "', '" & collection.SecureSQL(strImagePath) & "', " & intImageWidth & ", " & intImageHeight & ",'" & collection.SecureSQL(strBiography) & "', '" & collection.SecureSQL(objDataProvider.ProviderName) & "', '" & collection.SecureSQL(strRemoteDirectorIdentifier) & "')"
                                cnnConnection.Execute(strSQL)
                                'Get the director id
                                strSQL = "SELECT intID FROM tblDirectors WHERE nvcName = '" & collection.SecureSQL(strActualDirector) & "'"
                                rstRecordset.Close()
                                rstRecordset.Open(strSQL, cnnConnection)
                                If rstRecordset.EOF Then
                                    intDirector = 0
                                Else
                                    intDirector = rstRecordset.Fields("intID").Value
                                End If
                            Else
                                intDirector = rstRecordset.Fields("intID").Value
                            End If
                        End If

                        ' ReleaseDate is required; empty text becomes SQL NULL, and other text is
                        ' parsed by CDate and written as a Jet date literal, e.g. "2004-03-15"
                        ' becomes #2004-03-15#, while unparsable text throws into the outer Catch.
                        strReleaseDate = xmlNode.SelectSingleNode("ReleaseDate").InnerText
                        If strReleaseDate <> "" Then
                            strReleaseDate = "#" & CDate(strReleaseDate).ToString("yyyy-MM-dd") & "#"
                        Else
                            strReleaseDate = "NULL"
                        End If

                        Dim strCover As String, intCoverWidth As Integer, intCoverHeight As Integer
                        strCover = ""
                        intCoverWidth = 0
                        intCoverHeight = 0
                        ' The front cover is optional; its size is read before SaveTitleImages is
                        ' called and the image disposed, and the cover is referred to in the title
                        ' row by its new GUID.
                        xmlChildNode = xmlNode.SelectSingleNode("Images/Image[@Type = 'FrontCover']")
                        If xmlChildNode Is Nothing = False Then
                            Dim imgCover As System.Drawing.Image, strCoverIdentifier As String
                            imgCover = System.Drawing.Image.FromFile(xmlChildNode.SelectSingleNode("Location").InnerText)
                            strCoverIdentifier = Guid.NewGuid.ToString
                            strCover = strCoverIdentifier
                            intCoverWidth = imgCover.Width
                            intCoverHeight = imgCover.Height
                            collection.SaveTitleImages(strCoverIdentifier, imgCover)
                            imgCover.Dispose()
                        End If

                        ' Most text columns are cut to 255 characters with Left, though the
                        ' description is not; bolOnline is concatenated as True or False, which
                        ' Jet SQL accepts as Boolean literals, and bitWatched always starts at 0.
                        strSQL = "INSERT INTO tblTitles (nvcLocalTitle, nvcOriginalTitle, ntxDescription, nvcDirector, intDirector, intProductionYear, datDVDRelease, intRating, intRuntime, nvcFolder, nvcCover, intCoverWidth, intCoverHeight, nvcTrailerUrl, bitOnline, intOfflineNumber, nvcTagLine, bitWatched, intCertification, nvcCertificationCause, nvcDataProvider, nvcDataProviderId) VALUES ('" & collection.SecureSQL(Left(strTitle, 255)) & "','" & collection.SecureSQL(Left(strOriginalTitle, 255)) & "','" & collection.SecureSQL(strDescription) & "','" & collection.SecureSQL(Left(strDirector, 255)) & "'," & intDirector & "," & intProductionYear & ", " & strReleaseDate & ", " & intMPAARating & ", " & intRunningTime & ", '" & collection.SecureSQL(Left(strFolder, 255)) & "', '" & strCover & "', " & intCoverWidth & ", " & intCoverHeight & ", '" & collection.SecureSQL(Left(strTrailerUrl, 255)) & "', " & bolOnline & "," & intDiscNumber & ",'" & collection.SecureSQL(Left(strTagLine, 255)) & "', 0," & intCertificationId & ", '" & collection.SecureSQL(Left(strMPAARatingDescription, 255)) & "', '" & collection.SecureSQL(objDataProvider.ProviderName) & "', '" & collection.SecureSQL(strIdentifier) & "')"
                        cnnConnection.Execute(strSQL)

                        'Get the Title Id
                        strSQL = "SELECT intID FROM tblTitles ORDER BY intID DESC;"
                        rstRecordset.Close()
                        rstRecordset.Open(strSQL, cnnConnection)
                        If rstRecordset.EOF = False Then
                            Dim intTitleId As Integer = rstRecordset.Fields("intID").Value

                            'Add the genres
                            xmlNodes = xmlNode.SelectNodes("Genres/Genre")
                            For Each xmlChildNode In xmlNodes
                                Dim strGenre As String, alGenres As ArrayList, intGenre As Integer
                                'Get the genre id
                                strGenre = xmlChildNode.InnerText
                                ' Only genres whose text matches an entry in collection.aryGenres
                                ' exactly (case-sensitive, through ArrayList.Contains) are linked,
                                ' and a listed genre with no tblGenres row is skipped.
                                alGenres = New ArrayList(collection.aryGenres)
                                If alGenres.Contains(strGenre) Then
                                    strSQL = "SELECT intID FROM tblGenres WHERE nvcName = '" & SecureSQL(strGenre) & "'"
                                    rstRecordset.Close()
                                    rstRecordset.Open(strSQL, cnnConnection)
                                    If rstRecordset.EOF = False Then
                                        intGenre = rstRecordset.Fields("intID").Value
                                        strSQL = "INSERT INTO tblTitleGenre (intTitle, intGenre) VALUES (" & intTitleId & ", " & intGenre & ")"
                                        cnnConnection.Execute(strSQL)
                                    End If
                                End If
                            Next

                            'Add the actors
                            xmlNodes = xmlNode.SelectNodes("Persons/Person[@Role = 'Actor']")
                            For Each xmlChildNode In xmlNodes
                                Dim strActualActor As String, strRole As String, strRemoteActorIdentifier As String
                                Dim intActor As Integer
                                strActualActor = collection.GetNodeAttribute(xmlChildNode, "Name", "")
                                strRole = xmlChildNode.SelectSingleNode("Character").InnerText
                                'Get the actor's data if we need to
                                strSQL = "SELECT intID FROM tblActors WHERE nvcName = '" & collection.SecureSQL(strActualActor) & "'"
                                rstRecordset.Close()
                                rstRecordset.Open(strSQL, cnnConnection)
                                ' A new actor goes through the same steps as a new director: fetch
                                ' the person, save the headshot, insert the row, release the
                                ' person and read the id back by name.
                                If rstRecordset.EOF Then
                                    'We need to add the actor, retrieve the necesary data and add it
                                    strRemoteActorIdentifier = collection.GetNodeAttribute(xmlChildNode, "Identifier", "")
                                    strProcessDescription = collection.LocalizationStringShared(10460) & " '" & strActualActor & "'."
                                    Dim xmlActor As XmlDocument
                                    xmlActor = objDataProvider.RetrievePerson(strRemoteActorIdentifier)
                                    Dim imgImage As System.Drawing.Image, strImagePath As String, strImageIdentifier As String
                                    Dim intImageWidth As Integer, intImageHeight As Integer, strBiography As String
                                    strImagePath = ""
                                    intImageWidth = 0
                                    intImageHeight = 0
                                    strBiography = ""
                                    If xmlActor Is Nothing = False Then
                                        ' xmlChildNode is the loop variable, but reassigning it
                                        ' here does not change the iteration, because the next
                                        ' actor comes from the node list's enumerator and the
                                        ' actor node is not used again after this point.
                                        xmlChildNode = xmlActor.SelectSingleNode("Person/Images/Image[@Type = 'Headshot']")
                                        If xmlChildNode Is Nothing = False Then
                                            imgImage = System.Drawing.Image.FromFile(xmlChildNode.SelectSingleNode("Location").InnerText)
                                            strImageIdentifier = Guid.NewGuid.ToString
                                            strImagePath = strImageIdentifier
                                            imgImage.Save(collection.GetDatabasePath & "Photos/" & strImagePath & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                                            intImageWidth = imgImage.Width
                                            intImageHeight = imgImage.Height
                                            imgImage.Dispose()
                                        End If
                                        If xmlActor.SelectSingleNode("Person/Biography") Is Nothing = False Then
                                            strBiography = xmlActor.SelectSingleNode("Person/Biography").InnerText
                                        End If
                                    End If
                                    strProcessDescription = collection.LocalizationStringShared(10462) & " '" & strActualActor & "'."
                                    objDataProvider.ReleasePerson(strRemoteActorIdentifier)
                                    strSQL = "INSERT INTO tblActors (nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography, nvcDataProvider, nvcDataProviderId) VALUES ('" & collection.SecureSQL(strActualActor) & "', '" & collection.SecureSQL(strImagePath) & "', " & intImageWidth & ", " & intImageHeight & ",'" & collection.SecureSQL(strBiography) & "', '" & collection.SecureSQL(objDataProvider.ProviderName) & "', '" & collection.SecureSQL(strRemoteActorIdentifier) & "')"
                                    cnnConnection.Execute(strSQL)
                                    'Get the actor id
                                    strSQL = "SELECT intID FROM tblActors WHERE nvcName = '" & collection.SecureSQL(strActualActor) & "'"
                                    rstRecordset.Close()
                                    rstRecordset.Open(strSQL, cnnConnection)
                                    If rstRecordset.EOF Then
                                        intActor = 0
                                    Else
                                        intActor = rstRecordset.Fields("intID").Value
                                    End If
                                Else
                                    intActor = rstRecordset.Fields("intID").Value
                                End If
                                ' An actor whose id could not be read back gets no tblTitleActor
                                ' row, while the title itself stays stored.
                                If intActor <> 0 Then
                                    strSQL = "INSERT INTO tblTitleActor (intTitle, intActor, nvcCharacter) VALUES (" & intTitleId & "," & intActor & ",'" & collection.SecureSQL(strRole) & "')"
                                    cnnConnection.Execute(strSQL)
                                End If
                            Next
                        End If
                    Else
                        ' The document has no Title root element: the connection is closed, the
                        ' title released, and the job ends failed, with status 10464 replaced at
                        ' once by 10465.
                        cnnConnection.Close()
                        strProcessDescription = collection.LocalizationStringShared(10464)
                        objDataProvider.ReleaseTitle(strIdentifier)
                        strProcessDescription = collection.LocalizationStringShared(10465)
                        bolFinished = True
                        bolFailed = True
                        Exit Sub
                    End If
                Else
                    ' The loader produced no document; this takes the same failure exit as a
                    ' missing root element.
                    cnnConnection.Close()
                    strProcessDescription = collection.LocalizationStringShared(10464)
                    objDataProvider.ReleaseTitle(strIdentifier)
                    strProcessDescription = collection.LocalizationStringShared(10465)
                    bolFinished = True
                    bolFailed = True
                    Exit Sub
                End If
            Catch ex As Exception
                ' A missing element, a bad date, an unreadable image or a refused row ends the
                ' add: the database is closed, the title released, and the job ends finished and
                ' failed.
                cnnConnection.Close()
                ' The release is guarded so that an error from the provider inside this handler
                ' can't stop the status fields from being set.
                Try
                    objDataProvider.ReleaseTitle(strIdentifier)
                Catch exRelease As Exception
                End Try
                strProcessDescription = collection.LocalizationStringShared(10465)
                bolFinished = True
                bolFailed = True
                Exit Sub
            End Try

            ' Success path: the title is released and the connection closed before status 10466 is
            ' shown and the job is marked finished and not failed.
            strProcessDescription = collection.LocalizationStringShared(10464)
            objDataProvider.ReleaseTitle(strIdentifier)
            cnnConnection.Close()
            strProcessDescription = collection.LocalizationStringShared(10466)
            bolFinished = True
            bolFailed = False
		End Sub
	End Class
	
End Class
