Imports MCERSSReaderServer

''' <summary>
''' 003's tray program: reading the feeds into the stored list, and the settings window that edits
''' that list.
''' </summary>
Public Class Tray : Inherits InstalledTest

    ''' <summary>
    ''' Being a Shared ReadOnly field, this is set once, when the class is first used, so DataFolder
    ''' runs before any test body. Every Stored call, the direct write to feeds.xml and the deletion
    ''' of settings.xml all use this one folder.
    ''' </summary>
    Private Shared ReadOnly strData As String = DataFolder()

    ''' <summary>
    ''' The data folder is the user's application data folder; the tests give it one of their own
    ''' before the program asks for it.
    ''' </summary>
    Private Shared Function DataFolder() As String
        ' This must come before GetDataDirectory is called, so that the folder returned lies under
        ' Root and the tests never touch a real user's data.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Root & "rss")
        Return SystemHelper.GetDataDirectory()
    End Function

    Private Shared Sub Refresh()
        ' UpdateDisplay is non-public, so it is found and invoked by reflection with False as its
        ' one argument. Anything it throws arrives wrapped in a TargetInvocationException, which
        ' ThrowsAny(Of Exception) still accepts.
        GetType(FeedEntry).Assembly.GetType("MCERSSReaderServer.TrayApplication").GetMethod("UpdateDisplay", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, New Object() {False})
    End Sub

    Private Shared Function Feed(ByVal strTitle As String, ByVal strFile As String, ByVal strXml As String) As FeedEntry
        ' The feed body goes into a local file, and that path serves as the feed's Url, so reading
        ' the feed needs no network.
        IO.File.WriteAllText(strFile, strXml)
        ' A StartDate one day back is the same value the test later sets again to make a feed be
        ' read once more.
        Return New FeedEntry With {.Title = strTitle, .Url = strFile, .StartDate = Now.AddDays(-1)}
    End Function

    Private Shared Function Stored() As FeedManager
        ' Each call builds a new FeedManager from the saved files, so assertions see only what was
        ' written to disk, never another instance's unsaved changes.
        Dim oList As New FeedManager
        oList.LoadFeeds(strData)
        Return oList
    End Function

    ''' <summary>
    ''' The stored list with every feed taken out, not yet saved.
    ''' </summary>
    Private Shared Function EmptyList() As FeedManager
        Dim oList As FeedManager = Stored()
        ' GetFeed counts from 1 here. The first feed is removed by its Url until Count reaches
        ' zero, and on an already empty list the loop does not run. Callers save the result
        ' themselves.
        Do While oList.Count() > 0
            oList.RemoveFeed(oList.GetFeed(1).Url)
        Loop
        Return oList
    End Function

    <Fact>
    Public Sub DueFeedsAreReadIntoTheStoredListAndAFeedThatFailsKeepsItsArticles()
        ' CreateDirectory does not fail when the folder already exists, so each test can call it.
        IO.Directory.CreateDirectory(Root & "rss")
        Dim oList As FeedManager = EmptyList()
        ' An RSS 2.0 feed with two items: one identified by guid, the other only by link. The
        ' later assertions expect both, with "Two", the later pubDate, first.
        oList.AddFeed(Feed("News", Root & "rss/news.xml", "<rss version=""2.0""><channel><title>News</title>" & _
            "<item><title>One</title><guid>n1</guid><pubDate>Mon, 14 Dec 2026 10:00:00 GMT</pubDate></item>" & _
            "<item><title>Two</title><link>http://news.example/2</link><pubDate>Tue, 15 Dec 2026 10:00:00 GMT</pubDate></item></channel></rss>"))
        ' An RSS 1.0 (RDF) feed, whose item sits beside the channel rather than inside it.
        oList.AddFeed(Feed("Journal", Root & "rss/journal.xml", "<rdf:RDF xmlns:rdf=""http://www.w3.org/1999/02/22-rdf-syntax-ns#"" xmlns=""http://purl.org/rss/1.0/"">" & _
            "<channel><title>Journal</title></channel><item><title>Paper</title><link>http://journal.example/1</link></item></rdf:RDF>"))
        ' The list is saved because Refresh works from the stored list, not from oList.
        oList.SaveFeedList()

        Refresh()
        Dim oNews As FeedEntry = Stored().FindFeed(Root & "rss/news.xml")
        Assert.Equal(2, oNews.Statistics.ItemCount())
        ' Newest first.
        Assert.Equal("Two", oNews.Statistics.GetItem(1).Title)
        ' Reading a feed moves its StartDate from a day back to about now; five minutes leaves
        ' room for a slow run.
        Assert.True(oNews.StartDate > Now.AddMinutes(-5))
        Assert.Equal("Paper", Stored().FindFeed(Root & "rss/journal.xml").Statistics.GetItem(1).Title)

        ' A feed read again is not read twice; a feed that can't be read keeps what it had.
        oList = Stored()
        ' With its file gone, news can no longer be read once it is made due again. The count must
        ' stay at 2.
        IO.File.Delete(Root & "rss/news.xml")
        oList.FindFeed(Root & "rss/news.xml").StartDate = Now.AddDays(-1)
        oList.SaveFeedList()
        Refresh()
        Assert.Equal(2, Stored().FindFeed(Root & "rss/news.xml").Statistics.ItemCount())
        ' Journal's StartDate was moved up by the first refresh and was not reset, so it is not
        ' read again and keeps its single item.
        Assert.Equal(1, Stored().FindFeed(Root & "rss/journal.xml").Statistics.ItemCount())

        ' A list that can't be read fails that update alone; the next one reads the feeds.
        oList = Stored()
        oList.FindFeed(Root & "rss/journal.xml").StartDate = Now.AddDays(-1)
        ' The new journal file holds two items, one of them the already stored Paper. The final
        ' count of 2, not 3, expects Paper to be matched rather than added twice.
        IO.File.WriteAllText(Root & "rss/journal.xml", "<rdf:RDF xmlns:rdf=""http://www.w3.org/1999/02/22-rdf-syntax-ns#"" xmlns=""http://purl.org/rss/1.0/"">" & _
            "<item><title>Paper</title><link>http://journal.example/1</link></item><item><title>Review</title><link>http://journal.example/2</link></item></rdf:RDF>")
        IO.File.WriteAllText(IO.Path.Combine(strData, "feeds.xml"), "<feeds><feed")
        Assert.ThrowsAny(Of Exception)(Sub() Refresh())
        oList.SaveFeedList()
        Refresh()
        Assert.Equal(2, Stored().FindFeed(Root & "rss/journal.xml").Statistics.ItemCount())
    End Sub

    <Fact>
    Public Sub TheSettingsWindowAddsAFeedAndSavesIt()
        IO.Directory.CreateDirectory(Root & "rss")
        Dim oList As FeedManager = EmptyList()
        oList.SaveFeedList()
        IO.File.WriteAllText(Root & "rss/added.xml", "<rss><channel><item><title>Added</title></item></channel></rss>")

        ' Show and then Pump come before any control is read, so the window's loading has run and
        ' the list view is filled.
        Using frm As New MainForm
            frm.Show()
            Pump()
            ' Answering runs the Add menu handler, and the dialog it opens is handed to the answer
            ' sub, which fills it and clicks its accept button.
            Answering(Sub() CallPrivate(frm, "mnuFeedAdd_Click", Nothing, EventArgs.Empty), answer:=Sub(f)
                                                                                                  Dim dlg As FeedEditDialog = f
                                                                                                  dlg.Title = "Added"
                                                                                                  dlg.Url = Root & "rss/added.xml"
                                                                                                  dlg.AcceptButton.PerformClick()
                                                                                              End Sub)
            Dim lvwFeeds As ListView = GetPrivate(frm, "FeedsListView")
            ' The second column is the item count: 0 before any read, and 1 after the refresh
            ' below, the single item in added.xml.
            Assert.Equal("Added|0", lvwFeeds.Items(0).Text & "|" & lvwFeeds.Items(0).SubItems(1).Text)
            CallPrivate(frm, "SaveMenuItem_Click", Nothing, EventArgs.Empty)
            frm.Close()
            ' The tray refreshes what was saved.
            Assert.Equal(DialogResult.Yes, frm.DialogResult)
        End Using
        ' Refresh reads the saved list, including the feed added through the dialog, so a new
        ' window shows its item.
        Refresh()
        Using frm As New MainForm
            frm.Show()
            Pump()
            Dim lvwFeeds As ListView = GetPrivate(frm, "FeedsListView")
            Assert.Equal("Added|1", lvwFeeds.Items(0).Text & "|" & lvwFeeds.Items(0).SubItems(1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub TheSettingsWindowEditsClearsAndRemovesFeedsAndSavesTheProxy()
        IO.Directory.CreateDirectory(Root & "rss")
        Dim oList As FeedManager = EmptyList()
        Dim oFeed As FeedEntry = Feed("Old", Root & "rss/old.xml", "<rss><channel><item><title>A</title></item></channel></rss>")
        ' One stored item is added by hand so that the clear action has something to remove. The
        ' final assertion expects 0 items.
        oFeed.Statistics.Add(New ReportNode With {.Title = "A", .Key = "A"})
        oList.AddFeed(oFeed)
        oList.AddFeed(Feed("Gone", Root & "rss/gone.xml", "<rss/>"))
        oList.SaveFeedList()

        Using frm As New MainForm
            frm.Show()
            Pump()
            Dim lvwFeeds As ListView = GetPrivate(frm, "FeedsListView")
            ' Edit, and then Clear, act on the selected row. The first row is the one whose title
            ' ends up as "New".
            lvwFeeds.Items(0).Selected = True
            Answering(Sub() CallPrivate(frm, "mnuFeedEdit_Click", Nothing, EventArgs.Empty), answer:=Sub(f)
                                                                                                   Dim dlg As FeedEditDialog = f
                                                                                                   dlg.Title = "New"
                                                                                                   dlg.MsgTTL = 30
                                                                                                   dlg.AcceptButton.PerformClick()
                                                                                               End Sub)
            CallPrivate(frm, "mnuFeedClear_Click", Nothing, EventArgs.Empty)
            ' Only the second row is selected before Remove, so only "Gone" is taken out and one
            ' feed is left stored.
            lvwFeeds.Items(0).Selected = False
            lvwFeeds.Items(1).Selected = True
            CallPrivate(frm, "FeedRemoveMenuItem_Click", Nothing, EventArgs.Empty)
            ' The feed list is saved before the settings dialog opens. The proxy settings are
            ' stored separately and are checked through AppConfig.
            CallPrivate(frm, "SaveMenuItem_Click", Nothing, EventArgs.Empty)

            ' The proxy settings are saved with OK.
            Answering(Sub() CallPrivate(frm, "SettingsMenuItem_Click", Nothing, EventArgs.Empty), answer:=Sub(f)
                                                                                                        ' OfType searches only the dialog's direct controls.
                                                                                                        ' The first CheckBox and the first TextBox are the
                                                                                                        ' ones read back below as UseProxy and ProxyServer.
                                                                                                        f.Controls.OfType(Of CheckBox).First().Checked = True
                                                                                                        f.Controls.OfType(Of TextBox).First().Text = "proxy.example"
                                                                                                        f.AcceptButton.PerformClick()
                                                                                                    End Sub)
        End Using
        ' The list is reloaded from disk, so these checks cover what Save wrote, not the window's
        ' memory.
        Dim oStored As FeedManager = Stored()
        Assert.Equal(1, oStored.Count())
        Assert.Equal("New|30|0", oStored.GetFeed(1).Title & "|" & oStored.GetFeed(1).MsgTTL & "|" & oStored.GetFeed(1).Statistics.ItemCount())
        Dim oConfig As New AppConfig
        oConfig.Load()
        Assert.True(oConfig.UseProxy)
        Assert.Equal("proxy.example", oConfig.ProxyServer)
        ' The proxy settings are removed so they do not carry into other tests that use the same
        ' data folder.
        IO.File.Delete(strData & "/settings.xml")
    End Sub

End Class
