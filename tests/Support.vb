''' <summary>
''' mymovies.exe's Support menu: Check For Updates against the stand-in site.
''' </summary>
Public Class Support : Inherits InstalledTest

    Private Shared Function CheckForUpdates(ByVal objProxy As Net.IWebProxy) As String
        Dim objDefault As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
        Net.WebRequest.DefaultWebProxy = objProxy
        Try
            Using frm As Form = MainWindow()
                Return Answering(Sub() CallPrivate(frm, "mitUpdates_Click", Nothing, EventArgs.Empty), DialogResult.No)
            End Using
        Finally
            Net.WebRequest.DefaultWebProxy = objDefault
        End Try
    End Function

    <Fact>
    Public Sub CheckForUpdatesComparesTheSitesVersion()
        FreshDatabase()
        Assert.Equal("You have the newest version." & vbLf, CheckForUpdates(Net.WebRequest.DefaultWebProxy))

        ' A site that offers a newer version: a copy of the stand-in with another version.
        Dim strSite As String = Root & "newsite/"
        If IO.Directory.Exists(strSite) Then IO.Directory.Delete(strSite, True)
        IO.Directory.CreateDirectory(strSite)
        For Each strFile As String In IO.Directory.GetFiles(Repository & "stubs/WebSite/bin/Debug/net48")
            IO.File.Copy(strFile, strSite & IO.Path.GetFileName(strFile))
        Next
        IO.File.WriteAllText(strSite & "site.xml", IO.File.ReadAllText(strSite & "site.xml").Replace("version=""3.5.0.0""", "version=""3.6.0.0"""))
        Dim intPort As Integer = StartWebSite(strSite & "WebSite.exe")
        Assert.Equal("A newer version is available. Do you want to open the download page?" & vbLf, CheckForUpdates(New Net.WebProxy("http://127.0.0.1:" & intPort)))

        Dim objNoSite As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objNoSite.Start()
        Dim intNoPort As Integer = CType(objNoSite.LocalEndpoint, Net.IPEndPoint).Port
        objNoSite.Stop()
        Assert.Equal("The update information could not be read." & vbLf, CheckForUpdates(New Net.WebProxy("http://127.0.0.1:" & intNoPort)))
    End Sub

End Class
