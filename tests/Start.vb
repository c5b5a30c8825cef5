''' <summary>
''' mymovies.exe as the start command lays it out: its main window, the database upgrade at its
''' start, File > Exit and Support > About.
''' </summary>
Public Class Start : Inherits InstalledTest

    <Fact>
    Public Sub MainWindowOpensWithItsTextsProviderAndTitles()
        ' The seed rows give two titles, one actor and one director, so the status bar counts and
        ' the title order can be checked.
        FreshDatabase("INSERT INTO tblTitles (nvcLocalTitle) VALUES ('Blade Runner')", _
                      "INSERT INTO tblTitles (nvcLocalTitle) VALUES ('alien')", _
                      "INSERT INTO tblActors (nvcName) VALUES ('Sigourney Weaver')", _
                      "INSERT INTO tblDirectors (nvcName) VALUES ('Ridley Scott')")
        Using frm As New mymovies.AddMovie
            frm.Show()
            ' Controls are read only after Show and Pump, because the lists and status bar are
            ' checked as they stand once the form is shown.
            Pump()
            Assert.Equal("Search", frm.Controls("lblSearch").Text)
            Assert.Equal("Add title", frm.Controls("btnAddTitle").Text)
            ' Exactly one data provider is listed in the provider combo.
            Assert.Equal(New Object() {"DVD-venner.dk"}, CType(frm.Controls("cmbProvider"), ComboBox).Items.Cast(Of Object).ToArray())
            ' Jet sorts text without regard to case.
            Assert.Equal(New Object() {"alien", "Blade Runner"}, CType(frm.Controls("cmbMovies"), ComboBox).Items.Cast(Of Object).ToArray())
            ' The status bar panels are fields of the form, not members of its Controls
            ' collection, so they are read with GetPrivate.
            Assert.Equal("Titles: 2", CType(GetPrivate(frm, "sbpTotalMovies"), StatusBarPanel).Text)
            Assert.Equal("Actors: 1", CType(GetPrivate(frm, "sbpTotalActors"), StatusBarPanel).Text)
            Assert.Equal("Directors: 1", CType(GetPrivate(frm, "sbpTotalDirectors"), StatusBarPanel).Text)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub UpgradeAtStartLeavesACurrentDatabaseAsItIs()
        FreshDatabase()
        ' The certification names and sort values are captured before the form starts, so any
        ' change made at start-up would change this string.
        Dim strBefore As String = Sql("SELECT group_concat(nvcName || intSort) FROM tblCertifications")
        Using frm As New mymovies.AddMovie
            frm.Show()
            Pump()
            Assert.False(CBool(GetPrivate(frm, "bolFirstLoad")))
            frm.Close()
        End Using
        ' The version stays at 18 and the genres at 30, so a database that is already current is
        ' left alone. Sql returns integer columns as Long, hence 18L.
        Assert.Equal(18L, Sql("SELECT intVersion FROM tblDatabase"))
        Assert.Equal(strBefore, Sql("SELECT group_concat(nvcName || intSort) FROM tblCertifications"))
        Assert.Equal(30L, Sql("SELECT COUNT(*) FROM tblGenres"))
    End Sub

    <Fact>
    Public Sub ATitleLoadsUnderTheStartCommandAfterARestrictionIsSet()
        Dim objCollection As New MyMovies.collection
        ' The restriction is written through the collection object before the program starts.
        ' LastDataProvider is cleared so that it becomes non-empty only when the program loads a
        ' title, which is the signal polled for below.
        objCollection.SetRestriction("*", "PG-13")
        objCollection.SetConfiguration("LastDataProvider", "")
        ' The start command runs the program; a search with a single hit is typed into its search
        ' box (xdotool), and the title it loads has its texts decoded with HtmlDecode, which ends
        ' the program when it fails.
        Dim objStart As New ProcessStartInfo("bash", """" & Repository & "004_mymovies/start.sh""")
        objStart.UseShellExecute = False
        ' The start script gets the port taken from the http_proxy environment variable. If that
        ' variable is unset, New Uri throws before the program starts.
        objStart.EnvironmentVariables("WEBSITE_PORT") = New Uri(Environment.GetEnvironmentVariable("http_proxy")).Port.ToString()
        Using objProgram As Process = Process.Start(objStart)
            Try
                ' Its window, once shown: a click in its search box, then the search.
                Dim strWindow As String = ""
                ' xdotool prints one window id per line, and the loop polls, up to its limit of
                ' 30, until the output is not empty.
                Assert.True(Poll(Function()
                                     strWindow = Xdotool("search --name ""^Edit collection$""").Trim()
                                     Return strWindow <> ""
                                 End Function, 30))
                ' The pause gives the newly shown window time to become ready for input before the
                ' click.
                Threading.Thread.Sleep(2000)
                ' The click at 158, 53 inside the last matching window puts the focus in the
                ' search box, so the typed text and Return reach it.
                Xdotool("mousemove --window " & strWindow.Split(CChar(vbLf)).Last() & " 158 53 click 1")
                Xdotool("type blade")
                Xdotool("key Return")
                Assert.True(Poll(Function() objCollection.GetConfiguration("LastDataProvider") <> "", 10))
                ' WaitForExit returning False within 5000 ms means the program is still running
                ' after loading the title, so decoding its texts did not end it.
                Assert.False(objProgram.WaitForExit(5000))
            Finally
                ' The cleanup runs even when an assertion fails: the program is killed if still
                ' running, and both settings are reset so later tests start from the same state.
                If Not objProgram.HasExited Then objProgram.Kill()
                objCollection.SetRestriction("*", "")
                objCollection.SetConfiguration("LastDataProvider", "")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Runs xdotool and returns its standard output. ReadToEnd blocks until the process closes its
    ''' output, which keeps each command finished before the next one starts.
    ''' </summary>
    Private Shared Function Xdotool(ByVal strArguments As String) As String
        Dim objStart As New ProcessStartInfo("xdotool", strArguments)
        objStart.UseShellExecute = False
        objStart.RedirectStandardOutput = True
        Using objProcess As Process = Process.Start(objStart)
            Return objProcess.StandardOutput.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub ExitClosesTheMainWindow()
        FreshDatabase()
        Dim frm As New mymovies.AddMovie
        frm.Show()
        Pump()
        ' The exit handler disposes the form itself, which is why this test has no Using block.
        CallPrivate(frm, "mitExit_Click", Nothing, EventArgs.Empty)
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndClosesOnAClick()
        Dim frm As New mymovies.About
        frm.Show()
        Pump()
        Assert.Equal("My Movies - Version 2.50", frm.Controls("lblVersion").Text)
        ' A click on the About form disposes it.
        CallPrivate(frm, "About_Click", Nothing, EventArgs.Empty)
        Assert.True(frm.IsDisposed)
    End Sub

End Class
