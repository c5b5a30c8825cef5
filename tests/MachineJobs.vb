''' <summary>
''' 001's collection where it reaches the machine: the drives, through the WMI stand-in.
''' </summary>
Public Class MachineJobs : Inherits InstalledTest

    ''' <summary>
    ''' Only the root file system is probed, so these expectations hold on a machine whose root is a
    ''' local disk and which has no disc drive.
    ''' </summary>
    <Fact>
    Public Sub DrivesAreTypedAndNoDiscDriveIsFound()
        Dim objCollection As New MyMovies.collection
        ' The root file system is this machine's one local disk, and it has no disc drive.
        Assert.Equal("Local Disk", objCollection.Drive_GetType("/"))
        ' No disc drive gives an empty string rather than an error.
        Assert.Equal("", objCollection.DVDDrives())
        ' -1 is the value expected for a path that is not a disc.
        Assert.Equal(-1, objCollection.IsValidDVD("/"))
    End Sub

    ''' <summary>
    ''' Each Register call is checked and then undone, so these keys are back as they were for later
    ''' tests in the same registry.
    ''' </summary>
    <Fact>
    Public Sub HandlersAndTheStartMenuLinkAreRegisteredInMediaCentersKeys()
        ' The keys that Media Center's installation leaves.
        Const MediaCenter As String = "Software\Microsoft\Windows\CurrentVersion\Media Center"
        ' Only the key's existence matters, so it is closed at once. MONO_REGISTRY_PATH, set in
        ' Setup, places LocalMachine keys in the tests' registry under Root.
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(MediaCenter & "\Extensibility").Close()
        Dim objCollection As New MyMovies.collection

        ' CheckCopy is asserted after each change, so both directions are proved: True after
        ' registering, False after unregistering.
        objCollection.RegisterCopy()
        Assert.True(objCollection.CheckCopy())
        objCollection.UnregisterCopy()
        Assert.False(objCollection.CheckCopy())

        objCollection.RegisterPlayback()
        Using regHandler As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(MediaCenter & "\AutoPlayHandlers\Handlers\MyMovies")
            Assert.Equal("Play with My Movies", regHandler.GetValue("Action"))
            ' The handler points at mymovies.mcl inside InstallPath, the folder that start.sh
            ' --install-only lays out.
            Assert.Equal(InstallPath & "mymovies.mcl", regHandler.GetValue("InvokeMCL"))
        End Using
        Using regEvent As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(MediaCenter & "\AutoPlayHandlers\EventHandlers\PlayDVDMovieOnArrival")
            ' Only the value's name is checked here, not its data.
            Assert.Contains("MyMovies", regEvent.GetValueNames())
        End Using
        objCollection.UnregisterPlayback()
        ' Unregistering removes the handler key itself, so OpenSubKey returns Nothing.
        Assert.Null(Microsoft.Win32.Registry.LocalMachine.OpenSubKey(MediaCenter & "\AutoPlayHandlers\Handlers\MyMovies"))

        objCollection.RegisterStartMenuLink()
        Assert.True(objCollection.CheckStartMenuLink())
        objCollection.UnregisterStartMenuLink()
        Assert.False(objCollection.CheckStartMenuLink())
    End Sub

    ''' <summary>
    ''' The empty log that the stand-ins in stubs/Players write to.
    ''' </summary>
    Private Shared Function StubLog() As String
        Dim strLog As String = Root & "stub.log"
        ' File.Delete does nothing when the file is missing, so the first call in a run passes,
        ' and each test reads only its own lines.
        IO.File.Delete(strLog)
        ' The variable is set in this process's environment, so programs the collection starts
        ' inherit it.
        Environment.SetEnvironmentVariable("STUB_LOG", strLog)
        Return strLog
    End Function

    <Fact>
    Public Sub DiscImagesAreMountedWithTheVirtualDriveProgram()
        Dim objCollection As New MyMovies.collection
        Dim strLog As String = StubLog()
        objCollection.SetConfiguration("D-Tools", Repository & "stubs/Players/daemon.sh")
        ' An empty string means no error is reported. The mount happens in the background, so the
        ' log is polled for two lines.
        Assert.Equal("", objCollection.MountISOFile(Root & "films/Alien.iso"))
        ' Poll's result is not asserted; if lines are missing, the next assert fails and shows
        ' what the log holds.
        Poll(Function() IO.File.Exists(strLog) AndAlso IO.File.ReadAllLines(strLog).Length >= 2, 10)
        ' The expected order is an unmount of unit 0, then a mount of unit 0 with the image path.
        Assert.Equal(New String() {"daemon -unmount 0", "daemon -mount 0," & Root & "films/Alien.iso"}, IO.File.ReadAllLines(strLog))

        ' A program that can't be started is written to the log, and the program goes on.
        objCollection.SetConfiguration("D-Tools", Repository & "README.md")
        ' README.md exists but can't be started, so the failure goes to mymovies.log.txt in
        ' InstallPath and no message is returned.
        Assert.Equal("", objCollection.MountISOFile(Root & "films/Alien.iso"))
        Assert.True(Poll(Function() IO.File.ReadAllText(InstallPath & "mymovies.log.txt").Contains("Could not start Daemon Tools"), 10))

        objCollection.SetConfiguration("D-Tools", Root & "no-such-program")
        ' A path with no file behind it is reported at once as a returned message, unlike the
        ' unstartable file above.
        Assert.Equal("The disc image program is not configured.", objCollection.MountISOFile(Root & "films/Alien.iso"))
        ' Cleared so that later tests start with no disc image program.
        objCollection.SetConfiguration("D-Tools", "")
        ' A player that isn't there is reported the same way.
        Assert.Equal("The external player is not configured.", objCollection.StartExternalPlayer(Root & "films/Alien.avi"))
    End Sub

    <Fact>
    Public Sub APlayRunsToItsEndAndBringsMediaCenterBack()
        Dim objCollection As New MyMovies.collection
        Dim strLog As String = StubLog()
        ' Media Center's shell stand-in, where MONO_IOMAP finds C:\WINDOWS\eHome\ehshell.exe.
        IO.Directory.CreateDirectory("/WINDOWS/eHome")
        ' Overwrite is True so the test can run again. Its run shows in the log as "ehshell " with
        ' no argument.
        IO.File.Copy(Repository & "stubs/Players/ehshell.sh", "/WINDOWS/eHome/ehshell.exe", True)
        objCollection.SetConfiguration("ExternalPlayerPath", Repository & "stubs/Players/player.sh")
        ' {0} is replaced by the film's path, so the player gets just that path.
        objCollection.SetConfiguration("ExternalPlayerParms", "{0}")
        Try
            Assert.Equal("", objCollection.StartExternalPlayer(Root & "films/Alien.avi"))
            Assert.True(Poll(AddressOf objCollection.IsExternalPlayerExited, 10))
            Assert.Equal(New String() {"player " & Root & "films/Alien.avi", "ehshell "}, IO.File.ReadAllLines(strLog))

            ' A second play, with a player that plays for a second, is not over when it starts.
            objCollection.SetConfiguration("ExternalPlayerPath", "/bin/sh")
            ' sh -c takes the word after the command as $0, so the film path is passed but unused,
            ' and the play lasts about one second.
            objCollection.SetConfiguration("ExternalPlayerParms", "-c ""sleep 1"" {0}")
            Assert.Equal("", objCollection.StartExternalPlayer(Root & "films/Blade Runner.avi"))
            ' This is checked at once, inside the one-second sleep, so a play is not counted as
            ' finished as soon as it starts.
            Assert.False(objCollection.IsExternalPlayerExited())
            Assert.True(Poll(AddressOf objCollection.IsExternalPlayerExited, 10))

            ' A player that can't be started ends the play.
            objCollection.SetConfiguration("ExternalPlayerPath", Repository & "README.md")
            ' An unstartable player still returns no message; the play just ends.
            Assert.Equal("", objCollection.StartExternalPlayer(Root & "films/Alien.avi"))
            Assert.True(Poll(AddressOf objCollection.IsExternalPlayerExited, 10))
        Finally
            ' Finally resets the player even when an assert fails, so no other test finds it
            ' configured.
            objCollection.SetConfiguration("ExternalPlayerPath", "")
            objCollection.SetConfiguration("ExternalPlayerParms", "")
        End Try
    End Sub

    <Fact>
    Public Sub ADiscIsCopiedWithItsProgress()
        Dim strDisc As String = Root & "disc"
        Dim strTarget As String = Root & "copies/Alien"
        For Each strFolder As String In New String() {strDisc, Root & "copies"}
            If IO.Directory.Exists(strFolder) Then IO.Directory.Delete(strFolder, True)
        Next
        IO.Directory.CreateDirectory(strDisc & "/VIDEO_TS")
        ' A VB array bound is the upper index, so these are 10000 and 100000 bytes, 110000 in all.
        IO.File.WriteAllBytes(strDisc & "/VIDEO_TS/VIDEO_TS.IFO", New Byte(9999) {})
        IO.File.WriteAllBytes(strDisc & "/VIDEO_TS/VTS_01_1.VOB", New Byte(99999) {})
        Dim objCollection As New MyMovies.collection
        ' The disc in the drive is not a compact disc here.
        Assert.Equal(-1, objCollection.IsCopyAllowed(strDisc, strTarget))
        Assert.True(objCollection.CreateTargetFolder(strTarget))

        objCollection.Copy(strDisc, strTarget)
        ' Poll's result is not asserted; the asserts that follow fail if the copy did not finish.
        Poll(AddressOf objCollection.IsFinished, 20)
        Assert.False(objCollection.IsFailed())
        Assert.Equal(100, objCollection.ProgressPercentage())
        ' 110000 / 1024 = 107.4, shown as 107 KB for both done and total.
        Assert.Equal("107 KB / 107 KB", objCollection.ProgressKiloBytes())
        ' 110000 / 1048576 = 0.1, shown as 0 MB.
        Assert.Equal("0 MB / 0 MB", objCollection.ProgressMegaBytes())
        Assert.Equal("0:00", objCollection.TimeRemaining())
        Assert.Equal(100000, New IO.FileInfo(strTarget & "/VIDEO_TS/VTS_01_1.VOB").Length)
        Assert.Equal(10000, New IO.FileInfo(strTarget & "/VIDEO_TS/VIDEO_TS.IFO").Length)

        ' A disc taken out before the copy starts fails the copy.
        objCollection.Copy(Root & "no-disc", strTarget)
        ' Root & "no-disc" is never created, so the source is missing from the start.
        Assert.True(Poll(AddressOf objCollection.IsFailed, 10))
        ' A file that can't be written fails the copy; only the VIDEO_TS folder goes.
        IO.File.WriteAllText(strTarget & "/notes.txt", "")
        IO.File.Delete(strTarget & "/VIDEO_TS/VTS_01_1.VOB")
        ' A folder at the VOB's path makes writing that file fail.
        IO.Directory.CreateDirectory(strTarget & "/VIDEO_TS/VTS_01_1.VOB")
        objCollection.Copy(strDisc, strTarget)
        ' The folder's removal is polled, since a failed copy deletes VIDEO_TS while notes.txt,
        ' outside it, survives.
        Assert.True(Poll(Function() Not IO.Directory.Exists(strTarget & "/VIDEO_TS"), 10))
        Assert.True(objCollection.IsFailed())
        Assert.True(IO.File.Exists(strTarget & "/notes.txt"))
    End Sub

    <Fact>
    Public Sub CopyTargetsComeFromTheMachineConfigurationAndTheDrives()
        Dim objCollection As New MyMovies.collection
        ' A count of 1 with Folder0 under MediaFolders\DVDCopy gives one configured copy folder.
        objCollection.SetMachineConfigurationString("FolderCount", "1", "MediaFolders\DVDCopy")
        objCollection.SetMachineConfigurationString("Folder0", Root & "copies", "MediaFolders\DVDCopy")
        objCollection.SetMachineConfigurationString("DVDCopySource-DriveRoots", "1")
        Assert.Equal("1", objCollection.GetMachineConfigurationString("DVDCopySource-DriveRoots"))
        ' The root file system is this machine's one local disk.
        Assert.Equal(Root & "copies|/\", objCollection.CopyFolders())
        Assert.Equal("/\", objCollection.SubDirectories(""))
        objCollection.SetMachineConfigurationString("DVDCopySource-DriveRoots", "0")
        ' With DriveRoots "0", only the configured folder is left.
        Assert.Equal(Root & "copies", objCollection.CopyFolders())
    End Sub

    <Fact>
    Public Sub MediaCenterSettingsAndDevicesAreReadFromTheRegistry()
        ' Mono keeps HKEY_CURRENT_USER in the user's own folder, outside the tests' registry.
        Const Settings As String = "Software\Microsoft\Windows\CurrentVersion\Media Center\Settings\MCE.PerUserSettings"
        ' With False, DeleteSubKeyTree does not throw when the key is missing, so the test starts
        ' without these settings.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(Settings, False)
        Dim objCollection As New MyMovies.collection
        ' Without Media Center's settings: sounds on, not on top, no extender, no TheaterTek.
        Assert.Equal("True", objCollection.ButtonSoundsEnabled())
        Assert.Equal("False", objCollection.AlwaysOnTopEnabled())
        Assert.Equal("", objCollection.GetExtenderDevices())
        Assert.Null(objCollection.GetTheaterTekInstallPath())

        Using regSettings As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Settings)
            ' The values are stored as the strings "0" and "1", and the answers are read back as
            ' "False" and "True".
            regSettings.SetValue("soundEffectsEnabled", "0")
            regSettings.SetValue("enableAlwaysOnTop", "1")
        End Using
        Using regDevice As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\MediaCenterPeripheral\DeviceTable\Xbox")
            regDevice.SetValue("DvcFN", "Anna's Xbox 360")
            regDevice.SetValue("DvcUserAcct", "Mcx1")
        End Using
        Using regCommand As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("TheaterTek.playback\shell\open\command")
            regCommand.SetValue("", "/opt/theatertek/tt %1")
        End Using
        Assert.Equal("False", objCollection.ButtonSoundsEnabled())
        Assert.Equal("True", objCollection.AlwaysOnTopEnabled())
        ' The answer is a script array literal; the apostrophe in the device name is escaped with
        ' a backslash.
        Assert.Equal("new Array('Anna\'s Xbox 360','Mcx1')", objCollection.GetExtenderDevices())
        ' Only the program's path is kept; the " %1" placeholder is dropped.
        Assert.Equal("/opt/theatertek/tt", objCollection.GetTheaterTekInstallPath())
        ' Deleted again, because HKEY_CURRENT_USER is outside Root and Setup does not clear it.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(Settings, False)
    End Sub

    <Fact>
    Public Sub PlaybackFindsTheFirstVideoOfATitlesFolder()
        ' The file types as Windows registers them.
        Using regAvi As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(".avi")
            ' "video" here comes back as "Video"; .txt has no such value and gives "None".
            regAvi.SetValue("PerceivedType", "video")
        End Using
        Dim strFilms As String = Root & "playback/"
        If IO.Directory.Exists(strFilms) Then IO.Directory.Delete(strFilms, True)
        Touch(strFilms & "Alien/VIDEO_TS/VIDEO_TS.IFO")
        Touch(strFilms & "Blade Runner/part1.avi")
        Touch(strFilms & "Blade Runner/part2.avi")
        Touch(strFilms & "Casablanca/film.iso")
        Touch(strFilms & "Notes/readme.txt")
        Touch(strFilms & "Tom & Jerry/part1.avi")
        Touch(strFilms & "Tom & Jerry/part2.avi")
        ' The titles are asked for by ids 1 to 6 in insert order, which relies on the fresh, empty
        ' table.
        FreshDatabase()
        For Each strFolder As String In New String() {"Alien", "Blade Runner", "Casablanca", "Notes", "Gone", "Tom & Jerry"}
            ' None of the names holds a single quote, which this concatenated SQL would have to
            ' double.
            Sql("INSERT INTO tblTitles (nvcLocalTitle, nvcFolder) VALUES ('" & strFolder & "', '" & strFilms & strFolder & "')")
        Next
        Dim objCollection As New MyMovies.collection
        Assert.Equal("Video", objCollection.GetPerceivedType(".avi"))
        Assert.Equal("None", objCollection.GetPerceivedType(".txt"))

        ' A PC plays the DVD folder, a playlist of the videos, a disc image.
        Assert.Equal(strFilms & "Alien\VIDEO_TS\VIDEO_TS.IFO", objCollection.GetFirstCompatibleVideo(1, False, True, False))
        Assert.Equal(strFilms & "Blade Runner\mymovies.wpl", objCollection.GetFirstCompatibleVideo(2, False, True, False))
        Assert.Contains("part2.avi", IO.File.ReadAllText(strFilms & "Blade Runner/mymovies.wpl"))
        Assert.Equal(strFilms & "Casablanca/film.iso", objCollection.GetFirstCompatibleVideo(3, False, True, False))
        ' Notes holds only a text file, so no video is found and the answer is empty.
        Assert.Equal("", objCollection.GetFirstCompatibleVideo(4, False, True, False))
        ' Gone has a row but no folder on disk, which gives an answer starting with -2|.
        Assert.StartsWith("-2|", objCollection.GetFirstCompatibleVideo(5, False, True, False))
        ' A playlist of files whose names hold an ampersand is still XML.
        objCollection.GetFirstCompatibleVideo(6, False, True, False)
        ' Load throws on XML that is not well formed, so an unescaped ampersand would fail the
        ' test here.
        Call New XmlDocument().Load(strFilms & "Tom & Jerry/mymovies.wpl")
        ' An id with no title row gives -5.
        Assert.Equal("-5", objCollection.GetFirstCompatibleVideo(99, False, True, False))

        ' An Xbox 360 extender gets the playlist written anew; another extender the first video.
        Assert.Equal(strFilms & "Blade Runner\mymovies.wpl", objCollection.GetFirstCompatibleVideo(2, True, False, True))
        ' The fourth argument is the only one that differs from the call above; here it yields the
        ' first video's path, not the playlist.
        Assert.Equal(strFilms & "Blade Runner/part1.avi", objCollection.GetFirstCompatibleVideo(2, True, False, False))
    End Sub

End Class
