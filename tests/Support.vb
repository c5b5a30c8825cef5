''' <summary>
''' mymovies.exe's Support menu: Check For Updates against the stand-in site, and the pages handed
''' to the desktop's opener.
''' </summary>
Public Class Support : Inherits InstalledTest

    ''' <summary>Runs the action with a browser that writes the address it gets to a file, and
    ''' returns that address.</summary>
    Private Shared Function Opened(ByVal action As Action) As String
        ' The earlier output file is deleted first, so the poll cannot see an address left by a
        ' previous call.
        Dim strOpened As String = Root & "opened.txt"
        IO.File.Delete(strOpened)
        ' The script writes to a .part file and then renames it, so the output file appears only
        ' once it is complete and the poll never reads a half-written address.
        IO.File.WriteAllText(Root & "browser.sh", "echo ""$1"" > " & strOpened & ".part && mv " & strOpened & ".part " & strOpened & vbLf)
        Environment.SetEnvironmentVariable("BROWSER", "sh " & Root & "browser.sh")
        action()
        ' The poll's result is ignored. If no file appears, ReadAllText throws and the test fails
        ' there.
        Poll(Function() IO.File.Exists(strOpened), 30)
        Return IO.File.ReadAllText(strOpened).TrimEnd()
    End Function

    <Fact>
    Public Sub ForumAndDonateOpenTheirPages()
        FreshDatabase()
        Using frm As Form = MainWindow()
            Assert.Equal("http://www.filmshelf.example/forum.aspx", Opened(Sub() CallPrivate(frm, "mitForum_Click", Nothing, EventArgs.Empty)))
        End Using
        Using frm As New mymovies.About
            Assert.StartsWith("https://www.paypal.com/xclick/business=donate%40owner.example&item_name=My+Movies&", Opened(Sub() CallPrivate(frm, "picDonate_Click", Nothing, EventArgs.Empty)))
        End Using
    End Sub

    Private Shared Function CheckForUpdates(ByVal objProxy As Net.IWebProxy, Optional ByVal objAnswer As DialogResult = DialogResult.No) As String
        ' The process-wide default proxy is swapped so that the form's web requests go through the
        ' given proxy. Finally restores it even when the call throws. objAnswer is the reply given
        ' to the message box, and the returned string is the text that box showed.
        Dim objDefault As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
        Net.WebRequest.DefaultWebProxy = objProxy
        Try
            Using frm As Form = MainWindow()
                Return Answering(Sub() CallPrivate(frm, "mitUpdates_Click", Nothing, EventArgs.Empty), objAnswer)
            End Using
        Finally
            Net.WebRequest.DefaultWebProxy = objDefault
        End Try
    End Function

    <Fact>
    Public Sub CheckForUpdatesComparesTheSitesVersion()
        FreshDatabase()
        Assert.Equal("You have the newest version." & vbLf, CheckForUpdates(Net.WebRequest.DefaultWebProxy))

        ' A site that offers a newer version, one revision up: a copy of the stand-in with that
        ' version.
        Dim strSite As String = Root & "newsite/"
        ' The copy is remade from scratch on each run, so files from an earlier run cannot remain.
        If IO.Directory.Exists(strSite) Then IO.Directory.Delete(strSite, True)
        IO.Directory.CreateDirectory(strSite)
        For Each strFile As String In IO.Directory.GetFiles(Repository & "stubs/WebSite/bin/Debug/net48")
            IO.File.Copy(strFile, strSite & IO.Path.GetFileName(strFile))
        Next
        IO.File.WriteAllText(strSite & "site.xml", IO.File.ReadAllText(strSite & "site.xml").Replace("version=""3.5.0.0""", "version=""3.5.0.1"""))
        Dim intPort As Integer = StartWebSite(strSite & "WebSite.exe")
        Dim strMessage As String = ""
        ' Answering Yes makes the program open the download page, and Opened captures its address.
        Assert.Equal("http://www.filmshelf.example/", Opened(Sub() strMessage = CheckForUpdates(New Net.WebProxy("http://127.0.0.1:" & intPort), DialogResult.Yes)))
        Assert.Equal("A newer version is available. Do you want to open the download page?" & vbLf, strMessage)

        ' A free port has nothing listening on it, so the request fails and the read error is
        ' shown instead of a version result.
        Assert.Equal("The update information could not be read." & vbLf, CheckForUpdates(New Net.WebProxy("http://127.0.0.1:" & FreePort())))
    End Sub

End Class
