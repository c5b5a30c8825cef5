''' <summary>
''' mymovies.exe's File menu imports (folders, text file, DVD Profiler XML) and Database > Open.
''' </summary>
Public Class Importing : Inherits InstalledTest

    Private Shared Sub Jpeg(ByVal strFile As String, ByVal intWidth As Integer, ByVal intHeight As Integer)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strFile))
        Using bmp As New Bitmap(intWidth, intHeight)
            bmp.Save(strFile, Imaging.ImageFormat.Jpeg)
        End Using
    End Sub

    <Fact>
    Public Sub FolderImportAddsEachFolderWithVideosOnceAndLogsTheRest()
        FreshDatabase()
        Dim strFilms As String = Root & "folders"
        If IO.Directory.Exists(strFilms) Then IO.Directory.Delete(strFilms, True)
        IO.Directory.CreateDirectory(strFilms & "/Alien/VIDEO_TS")
        Touch(strFilms & "/Blade Runner/film.avi")
        Touch(strFilms & "/Casablanca/film.iso")
        Touch(strFilms & "/Notes/readme.txt")
        Touch(strFilms & "/Sci-Fi/Aliens/aliens.mp4")
        Using frm As Form = MainWindow()
            mymovies.AddMovie.strImportStatus = ""
            CallPrivate(frm, "IndexDirectory", strFilms, False)
            Assert.Equal("Alien|-1|" & strFilms & "/Alien,Aliens - Rumvæsnerne vender tilbage|-1|" & strFilms & "/Sci-Fi/Aliens,Blade Runner|-1|" & strFilms & "/Blade Runner", _
                Sql("SELECT group_concat(nvcLocalTitle || '|' || bitOnline || '|' || nvcFolder) FROM (SELECT * FROM tblTitles ORDER BY nvcLocalTitle)"))
            Dim strLog As String = mymovies.AddMovie.strImportStatus
            Assert.Contains("Added ""Alien"" found by ""Alien"" from folder """ & strFilms & "/Alien""", strLog)
            Assert.Contains("No match for ""Casablanca"" in folder", strLog)
            Assert.Contains("No videos in folder """ & strFilms & "/Notes""", strLog)

            ' New Folders passes over the folders already in the collection, nested ones too.
            mymovies.AddMovie.strImportStatus = ""
            CallPrivate(frm, "IndexDirectory", strFilms, False)
            CallPrivate(frm, "IndexDirectory", strFilms & "/Sci-Fi", False)
            Assert.Equal(3L, CLng(Sql("SELECT COUNT(*) FROM tblTitles")))
            Assert.Contains("Already in the collection: """ & strFilms & "/Alien""", mymovies.AddMovie.strImportStatus)
        End Using
    End Sub

    <Fact>
    Public Sub TextFileImportPreviewsAndAddsOfflineTitlesWithTheirDiscNumbers()
        FreshDatabase()
        Dim strFile As String = Root & "titles.txt"
        IO.File.WriteAllText(strFile, "Alien" & vbTab & "3" & vbLf & "Blade Runner" & vbLf & vbLf & "Casablanca" & vbLf)

        Using frmImport As New mymovies.FileImport
            frmImport.Show()
            Answering(Sub() CallPrivate(frmImport, "btnSelectFile_Click", Nothing, EventArgs.Empty), strInput:=strFile, dlgFile:=Field(frmImport, "dlgOpenFile"))
            Assert.Equal("Alien (Disc 3)" & vbCrLf & "Blade Runner" & vbCrLf & "Casablanca" & vbCrLf, frmImport.Controls("txtTitles").Text)
        End Using

        Using frm As Form = MainWindow()
            Dim Import As Action = Sub() CallPrivate(frm, "mitTextFile_Click", Nothing, EventArgs.Empty)
            ' Import without choosing a file imports nothing, whatever an earlier dialog chose.
            Answering(Import, answer:=Sub(f) If TypeOf f Is mymovies.FileImport Then f.AcceptButton.PerformClick() Else f.Close())
            Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM tblTitles")))

            Answering(Import, answer:=Sub(f)
                                           If TypeOf f Is mymovies.FileImport Then
                                               mymovies.FileImport.strImportFile = strFile
                                               f.AcceptButton.PerformClick()
                                           Else
                                               f.Close()
                                           End If
                                       End Sub)
            Assert.Equal("Alien|0|3,Blade Runner|0|0", Sql("SELECT group_concat(nvcLocalTitle || '|' || bitOnline || '|' || intOfflineNumber) FROM (SELECT * FROM tblTitles ORDER BY nvcLocalTitle)"))
            Assert.Contains("No match for ""Casablanca"".", mymovies.AddMovie.strImportStatus)
        End Using
    End Sub

    Private Shared Function Export(ByVal ParamArray astrDVDs() As String) As String
        Dim strFile As String = Root & "profiler/export.xml"
        IO.File.WriteAllText(strFile, "<Collection>" & String.Join("", astrDVDs) & "</Collection>")
        Return strFile
    End Function

    Private Const Alien As String = "<DVD><ID>DVD1</ID><Title>Alien</Title><CollectionType>Owned</CollectionType>" & _
        "<ProductionYear>1979</ProductionYear><Released>2004-03-05</Released><RunningTime>117</RunningTime><Rating>15 år</Rating>" & _
        "<Review><ReviewFilm>8</ReviewFilm></Review><Overview>In space.</Overview><CollectionNumber>12</CollectionNumber>" & _
        "<Genres><Genre>Science-Fiction</Genre><Genre>Horror</Genre></Genres>" & _
        "<Actors><Actor><FirstName>Sigourney</FirstName><LastName>Weaver</LastName><Role>Ripley</Role></Actor></Actors>" & _
        "<Credits><Credit><FirstName>Ridley</FirstName><LastName>Scott</LastName><CreditType>Direction</CreditType></Credit></Credits></DVD>"
    Private Const Ordered As String = "<DVD><ID>DVD2</ID><Title>Aliens</Title><CollectionType>Ordered</CollectionType></DVD>"
    ' Its notes name an online folder without the closing bracket.
    Private Const Blade As String = "<DVD><ID>DVD3</ID><Title>Blade Runner</Title><CollectionType>Owned</CollectionType><Notes>[ONLINELOCATION=""/films</Notes></DVD>"

    <Fact>
    Public Sub DVDProfilerImportAddsOwnedTitlesAndRemovesThoseNoLongerExported()
        FreshDatabase()
        Dim strFolder As String = Root & "profiler"
        If IO.Directory.Exists(strFolder) Then IO.Directory.Delete(strFolder, True)
        Jpeg(strFolder & "/IMAGES/DVD1f.jpg", 200, 280)
        Jpeg(strFolder & "/HEADSHOTS/Ridley Scott.jpg", 50, 70)
        Using frm As Form = MainWindow()
            Dim strExport As String = Export(Alien, Ordered)
            ' The folder dialog opens on the folder remembered in the config.
            CallPrivate(frm, "SetConfiguration", "DVDProfilerPath", strFolder)
            Dim Import As Action = Sub() CallPrivate(frm, "mitDVDProfiler_Click", Nothing, EventArgs.Empty)
            Answering(Import, strInput:=strExport, dlgFile:=Field(frm, "SelectImportFile"))

            Assert.Equal("Alien|1979|117|8|2004-03-05|R|Ridley Scott", Sql("SELECT nvcLocalTitle || '|' || intProductionYear || '|' || intRuntime || '|' || intRating || '|' || datDVDRelease || '|' || tblCertifications.nvcName || '|' || tblDirectors.nvcName FROM tblTitles, tblCertifications, tblDirectors WHERE tblCertifications.intId = intCertification AND tblDirectors.intId = intDirector"))
            Assert.Equal("Horror,Science-Fiction", Sql("SELECT group_concat(nvcName) FROM (SELECT nvcName FROM tblGenres, tblTitleGenre WHERE tblGenres.intId = intGenre ORDER BY nvcName)"))
            Assert.Equal("Sigourney Weaver|Ripley", Sql("SELECT nvcName || '|' || nvcCharacter FROM tblActors, tblTitleActor WHERE tblActors.intId = intActor"))
            Assert.True(IO.File.Exists(DatabasePath & "Photos/" & Sql("SELECT nvcImage FROM tblDirectors") & ".jpg"))
            Dim strCover As String = Sql("SELECT nvcCover FROM tblTitles")
            Assert.Equal(4, IO.Directory.GetFiles(DatabasePath & "Covers", "*" & strCover & ".jpg").Length)
            Dim xmlConfig As New XmlDocument
            xmlConfig.Load(InstallPath & "mymovies.exe.config")
            Assert.Equal(strExport, xmlConfig.SelectSingleNode("configuration/appSettings/add[@key = 'DVDProfilerFile']/@value").Value)

            Answering(Import, strInput:=Export(Blade), dlgFile:=Field(frm, "SelectImportFile"))
            Assert.Equal("Blade Runner", Sql("SELECT group_concat(nvcLocalTitle) FROM tblTitles"))
            Assert.Empty(IO.Directory.GetFiles(DatabasePath & "Covers", "*" & strCover & ".jpg"))

            IO.Directory.Delete(strFolder & "/IMAGES", True)
            Assert.Equal("The folder must hold the folder IMAGES." & vbLf, Answering(Import, strInput:=strExport, dlgFile:=Field(frm, "SelectImportFile")))
        End Using
    End Sub

    <Fact>
    Public Sub DatabaseOpenTakesADatabaseBesideCoversAndPhotos()
        FreshDatabase("INSERT INTO tblTitles (nvcLocalTitle) VALUES ('Alien')")
        Dim strOther As String = Root & "other/"
        If IO.Directory.Exists(strOther) Then IO.Directory.Delete(strOther, True)
        IO.Directory.CreateDirectory(strOther)
        Sql("PRAGMA wal_checkpoint")
        IO.File.Copy(DatabasePath & "mymovies.mdb", strOther & "mymovies.mdb")
        Using frm As Form = MainWindow()
            Dim Open As Action = Sub() CallPrivate(frm, "mitDatabaseOpen_Click", Nothing, EventArgs.Empty)
            ' Asked again after the message, the user cancels.
            Assert.Equal("The folder of the database must hold the folders Covers and Photos." & vbLf, _
                Answering(Open, strInput:=strOther & "mymovies.mdb", dlgFile:=Field(frm, "OpenDatabaseFile")))
            Assert.Equal(DatabasePath, CallPrivate(frm, "GetDatabasePath"))

            IO.Directory.CreateDirectory(strOther & "Covers")
            IO.Directory.CreateDirectory(strOther & "Photos")
            Try
                Assert.Equal("", Answering(Open, strInput:=strOther & "mymovies.mdb", dlgFile:=Field(frm, "OpenDatabaseFile")))
                Assert.Equal(strOther, CallPrivate(frm, "GetDatabasePath"))
                Assert.Equal(New Object() {"Alien"}, CType(frm.Controls("cmbMovies"), ComboBox).Items.Cast(Of Object).ToArray())
                Assert.Equal(6, CType(frm.Controls("cmbMPAARating"), ComboBox).Items.Count)
                ' The next start keeps it.
                Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\My Movies").Flush()
                RunStart()
                Assert.Contains(">" & strOther & "<", IO.File.ReadAllText(Root & "registry/LocalMachine/software/my movies/values.xml"))
            Finally
                CallPrivate(frm, "SetDatabasePath", DatabasePath)
                Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\My Movies").Flush()
            End Try
        End Using
    End Sub

End Class
