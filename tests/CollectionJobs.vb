''' <summary>
''' 001's collection as the Media Center pages call it, on the installed layout.
''' </summary>
Public Class CollectionJobs : Inherits InstalledTest

    ''' <summary>
    ''' The add and update calls return before their job is done, so each one is followed by Poll on
    ''' the matching Finished function before Failed or the database is read.
    ''' </summary>
    <Fact>
    Public Sub AddingAndUpdatingATitleRunOnTheWorkers()
        FreshDatabase()
        Dim objCollection As New MyMovies.collection
        Assert.Equal("DVD-venner.dk", objCollection.GetDataProviderNames())

        ' The arguments after the id are the online flag, the folder and the offline number: this
        ' title is stored online (-1) in /films/Aliens, and the next one offline as number 7.
        objCollection.AddTitle("DVD-venner.dk", "1002", True, "/films/Aliens", 0)
        Assert.True(Poll(AddressOf objCollection.AddTitleFinished))
        Assert.False(objCollection.AddTitleFailed())
        ' One row, joined to its certification and director names; the expected values are what
        ' provider id 1002 gives.
        Assert.Equal("Aliens - Rumvæsnerne vender tilbage|Aliens|/films/Aliens|-1|137|R|James Cameron", Sql("SELECT nvcLocalTitle || '|' || nvcOriginalTitle || '|' || nvcFolder || '|' || bitOnline || '|' || intRuntime || '|' || tblCertifications.nvcName || '|' || tblDirectors.nvcName FROM tblTitles, tblCertifications, tblDirectors WHERE tblCertifications.intId = intCertification AND tblDirectors.intId = intDirector"))
        Assert.Equal(2L, CLng(Sql("SELECT COUNT(*) FROM tblTitleActor")))
        Dim strCover As String = Sql("SELECT nvcCover FROM tblTitles")
        ' Four cover files carry the cover's name, one for each prefix (none, tmb, onl and out),
        ' the same set the RemoveTitle test creates.
        Assert.Equal(4, IO.Directory.GetFiles(DatabasePath & "Covers", "*" & strCover & "*").Length)

        objCollection.AddTitle("DVD-venner.dk", "1003", False, "", 7)
        Assert.True(Poll(AddressOf objCollection.AddTitleFinished))
        Assert.Equal("0|7", Sql("SELECT bitOnline || '|' || intOfflineNumber FROM tblTitles WHERE nvcLocalTitle = 'Blade Runner'"))

        ' The row is spoiled first so that the update's work shows: original title x and runtime 0
        ' must come back as Aliens and 137.
        Sql("UPDATE tblTitles SET nvcOriginalTitle = 'x', intRuntime = 0 WHERE nvcLocalTitle LIKE 'Aliens%'")
        objCollection.UpdateTitle("DVD-venner.dk", "1002", CInt(Sql("SELECT intId FROM tblTitles WHERE nvcLocalTitle LIKE 'Aliens%'")))
        Assert.True(Poll(AddressOf objCollection.UpdateTitleFinished))
        Assert.False(objCollection.UpdateTitleFailed())
        Assert.Equal("Aliens|137", Sql("SELECT nvcOriginalTitle || '|' || intRuntime FROM tblTitles WHERE nvcLocalTitle LIKE 'Aliens%'"))
        Assert.Equal("Title updated.", objCollection.UpdateTitleProcessDescription())
        ' 9999 is an id the provider can't supply, so the job fails and reports its failure
        ' message.
        objCollection.UpdateTitle("DVD-venner.dk", "9999", 1)
        Assert.True(Poll(AddressOf objCollection.UpdateTitleFinished))
        Assert.True(objCollection.UpdateTitleFailed())
        Assert.Equal("The title could not be updated.", objCollection.UpdateTitleProcessDescription())

        objCollection.AddTitle("No such provider", "1002", True, "", 0)
        ' An unknown provider fails before any job starts, so no Poll is needed; And, unlike
        ' AndAlso, calls both functions.
        Assert.True(objCollection.AddTitleFinished() And objCollection.AddTitleFailed())

        ' A row that the database refuses ends the job, finished and failed.
        Sql("CREATE TRIGGER tgrRefuse BEFORE UPDATE ON tblTitles BEGIN SELECT RAISE(ABORT, 'refused'); END")
        objCollection.UpdateTitle("DVD-venner.dk", "1002", CInt(Sql("SELECT intId FROM tblTitles WHERE nvcLocalTitle LIKE 'Aliens%'")))
        Assert.True(Poll(AddressOf objCollection.UpdateTitleFinished, 20))
        Assert.True(objCollection.UpdateTitleFailed())
        ' The update trigger is still in place; this one also blocks inserts, so adding 1003 fails
        ' too.
        Sql("CREATE TRIGGER tgrRefuseNew BEFORE INSERT ON tblTitles BEGIN SELECT RAISE(ABORT, 'refused'); END")
        objCollection.AddTitle("DVD-venner.dk", "1003", True, "", 0)
        Assert.True(Poll(AddressOf objCollection.AddTitleFinished, 20))
        Assert.True(objCollection.AddTitleFailed())
    End Sub

    ''' <summary>
    ''' Two titles with every column filled, as the programs add them.
    ''' </summary>
    Private Shared Sub TwoTitles()
        Const Title As String = "INSERT INTO tblTitles (nvcLocalTitle, nvcOriginalTitle, ntxDescription, nvcTagLine, nvcDirector, intDirector, intProductionYear, intCertification, nvcCertificationCause, bitOnline, bitWatched, nvcCover, intCoverWidth, intCoverHeight, nvcFolder, intOfflineNumber, intRating, intRuntime, nvcTrailerUrl, nvcDataProvider, nvcDataProviderId) VALUES "
        FreshDatabase("INSERT INTO tblDirectors (nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography) VALUES ('Ridley Scott', '', 0, 0, '')", _
                      "INSERT INTO tblActors (nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography) VALUES ('Sigourney Weaver', '', 0, 0, '')", _
                      Title & "('Alien', 'Alien', 'In space.', '', 'Ridley Scott', 1, 1979, 5, '', -1, 0, '', 0, 0, '/films/Alien', 0, 8, 117, '', '', '')", _
                      Title & "('Blade Runner', 'Blade Runner', 'In LA.', '', 'Ridley Scott', 1, 1982, 3, '', 0, 0, '', 0, 0, '', 4, 6, 117, '', '', '')", _
                      "INSERT INTO tblTitleActor (intTitle, intActor, nvcCharacter) VALUES (1, 1, 'Ripley')", _
                      "INSERT INTO tblTitleActor (intTitle, intActor, nvcCharacter) VALUES (2, 1, 'Zhora')", _
                      "INSERT INTO tblTitleGenre (intTitle, intGenre) VALUES (1, 22)", _
                      "INSERT INTO tblFilters (nvcName, intOnline, intWatched, intLentOut, intMinProductionYear, intMaxProductionYear, intMinRuntime, intMaxRuntime, intMinRating, intMaxRating, intMinCertification, intMaxCertification) VALUES ('Old', 0, 0, 0, 1900, 1980, 0, 0, 0, 0, 0, 0)")
    End Sub

    <Fact>
    Public Sub EveryViewModeBuildsItsFocusTable()
        TwoTitles()
        ' An apostrophe and markup in a title keep every item a script array.
        Sql("UPDATE tblTitles SET nvcLocalTitle = 'Alien''s <Director>' WHERE intId = 1")
        Dim objCollection As New MyMovies.collection
        ' Each row holds the view, the filter kind, the filter value, the column to sort by and
        ' the text the HTML must contain. Spaces show as &nbsp;, so Director 1 and Year 1982 look
        ' for Blade&nbsp;Runner; rows expecting Alien also match the renamed title, which still
        ' starts with Alien.
        For Each astrView() As String In {New String() {"Titles", "", "", "nvcLocalTitle", "Alien"}, _
                                         New String() {"Titles", "Actor", "1", "nvcLocalTitle", "Alien"}, _
                                         New String() {"Titles", "Director", "1", "nvcLocalTitle", "Blade&nbsp;Runner"}, _
                                         New String() {"Titles", "Genre", "22", "nvcLocalTitle", "Alien"}, _
                                         New String() {"Titles", "Year", "1982", "nvcLocalTitle", "Blade&nbsp;Runner"}, _
                                         New String() {"DirectorAndActors", "Title", "1", "nvcName", "Sigourney&nbsp;Weaver"}, _
                                         New String() {"Actors", "", "", "nvcName", "Sigourney&nbsp;Weaver"}, _
                                         New String() {"Directors", "", "", "nvcName", "Ridley&nbsp;Scott"}, _
                                         New String() {"TopActors", "", "", "nvcName", "Sigourney&nbsp;Weaver"}, _
                                         New String() {"TopDirectors", "", "", "nvcName", "Ridley&nbsp;Scott"}, _
                                         New String() {"Genres", "", "", "tblGenres.nvcName", "Science&#8209;Fiction"}, _
                                         New String() {"Years", "", "", "intID", "1979"}, _
                                         New String() {"Filters", "", "", "nvcName", "Old"}}
            Dim strItems As String = objCollection.GetFocusTable(astrView(0), astrView(0), astrView(3), "ASC", astrView(1), astrView(2), 4, 0, bolRestricted:=False)
            ' Each item is a JavaScript array that the pages evaluate.
            For Each strItem As String In strItems.Split("|"c)
                ' Tolerant = False makes any syntax error throw and fail the test; Call New is
                ' VB's way to use a new object once without a variable.
                Call New Esprima.JavaScriptParser(New Esprima.ParserOptions With {.Tolerant = False}).ParseScript(strItem)
            Next
            Assert.Contains(astrView(4), objCollection.GetFocusTableHTML())
        Next
    End Sub

    <Fact>
    Public Sub SearchingTheCollectionListsMatchesOrNothing()
        TwoTitles()
        Dim objCollection As New MyMovies.collection
        ' blade finds Blade Runner despite the difference in case: one item.
        Assert.Equal(1, objCollection.GetSearchCollectionItems("Titles", "blade", False))
        Assert.Contains("'Blade Runner'", objCollection.GetFocusSearchTable("Titles", "blade", False))
        Assert.Contains("Blade&nbsp;Runner", objCollection.GetFocusSearchTableHTML())
        ' No match gives an empty string.
        Assert.Equal("", objCollection.GetFocusSearchTable("Titles", "casablanca", False))
        ' A title's markup characters are shown as text.
        Sql("INSERT INTO tblTitles (nvcLocalTitle, nvcOriginalTitle, intCertification) VALUES ('Tom & Jerry <b>', '', 5)")
        ' The result is discarded; the call only refills what GetFocusSearchTableHTML returns
        ' next.
        objCollection.GetFocusSearchTable("Titles", "jerry", False)
        Assert.Contains("Tom&nbsp;&amp;&nbsp;Jerry&nbsp;&lt;b&gt;", objCollection.GetFocusSearchTableHTML())
        Sql("DELETE FROM tblTitles WHERE nvcLocalTitle LIKE 'Tom%'")

        ' Jet compares text without regard to case: the title that starts with "b" comes first.
        Sql("INSERT INTO tblTitles (nvcLocalTitle, nvcOriginalTitle, intCertification) VALUES ('Aliens - tilbage', 'Aliens', 5)")
        ' Both Blade Runner and Aliens - tilbage contain a b; the test expects Blade Runner, which
        ' starts with B, as the first item.
        Assert.Contains("'Blade Runner'", objCollection.GetFocusSearchTable("Titles", "b", False).Split("|"c)(0))
        ' An unrestricted search lists the titles above the restriction too.
        objCollection.SetRestriction("*", "Unrated")
        Try
            ' An empty text matches every title, so with Unrated set for * all three titles must
            ' come back. The Finally clears the restriction, which the config file keeps for later
            ' tests.
            Assert.Equal(3, objCollection.GetFocusSearchTable("Titles", "", False).Split("|"c).Length)
        Finally
            objCollection.SetRestriction("*", "")
        End Try
    End Sub

    <Fact>
    Public Sub LocalizationConfigurationAndRestrictions()
        TwoTitles()
        Dim objCollection As New MyMovies.collection
        Assert.Equal("Add title", objCollection.LocalizationString(10022))
        Assert.Equal("Title added.", MyMovies.collection.LocalizationStringShared(10466))
        Assert.Equal("Science-Fiction", objCollection.LocalizationGenreString("Science-Fiction"))
        Assert.Equal("'English'", objCollection.GetLanguageNames())
        Assert.Equal("'en'", objCollection.GetLanguageIds())
        Assert.Equal("2.50", objCollection.GetVersion())

        objCollection.SetConfiguration("TrailerQuality", "300")
        Assert.Equal("300", objCollection.GetTrailerQuality())
        ' The value is set back to 56 so that later tests start from it.
        objCollection.SetConfiguration("TrailerQuality", "56")

        ' A restriction of PG-13 (sort 3) allows Blade Runner (PG-13) and not Alien (R); the pages'
        ' own scale puts PG-13 at 4.
        objCollection.SetRestriction("*", "PG-13")
        Assert.Equal("PG-13", objCollection.GetRestriction("*"))
        Assert.Equal("3", objCollection.GetMaxRestriction())
        Assert.True(objCollection.ParentalTitleAllowed(2, False, 4))
        Assert.False(objCollection.ParentalTitleAllowed(1, False, 4))
        objCollection.SetRestriction("*", "")

        ' A name with an apostrophe is found again, and kept once.
        objCollection.SetRestriction("O'Brien", "R")
        objCollection.SetRestriction("O'Brien", "PG-13")
        Assert.Equal("PG-13", objCollection.GetRestriction("O'Brien"))
        Dim xmlConfig As New XmlDocument
        xmlConfig.Load(InstallPath & "mymovies.exe.config")
        ' The XPath puts O'Brien in double quotes so its apostrophe doesn't end the literal; two
        ' settings must leave one element.
        Assert.Equal(1, xmlConfig.SelectNodes("//restriction[@name = ""O'Brien""]").Count)
    End Sub

    <Fact>
    Public Sub LoadTitleFillsTheItemAndTheWatchedStatusIsStored()
        TwoTitles()
        Dim objCollection As New MyMovies.collection
        ' Title 1 is marked watched. The filter added next is the second row after TwoTitles' Old,
        ' hence the filter value 2 below.
        objCollection.SetTitleWatchedStatus(1, 1)
        ' Jet keeps True as -1, so a filter of watched titles lists it.
        objCollection.CreateFilter("Seen", 0, 0, 0, 1900, 2000, 0, 200, 0, 10, 0, 10, "22|")
        objCollection.GetFocusTable("Titles", "Titles", "nvcLocalTitle", "ASC", "Filter", "2", 4, 0, bolRestricted:=False)
        Assert.Contains("Alien", objCollection.GetFocusTableHTML())
        objCollection.LoadTitle(1)
        ' Each field is as TwoTitles stored it; certification 5 reads as R.
        Assert.Equal("Alien|In space.|Ridley Scott|1979|8|117|R|/films/Alien", String.Join("|", objCollection.ItemTitle(), objCollection.ItemDescription(), objCollection.ItemDirector(), objCollection.ItemYear(), objCollection.ItemRating(), objCollection.ItemRuntime(), objCollection.ItemMPAARating(), objCollection.ItemFolder()))
        Assert.True(objCollection.ItemOnline())
        Assert.True(objCollection.ItemWatched())
        ' The apostrophe and the parentheses get a backslash, and CRLF becomes \n.
        Assert.Equal("it\'s \(a\)\n", objCollection.EscapeJavaScript("it's (a)" & vbCrLf))
    End Sub

    <Fact>
    Public Sub TheProvidersSearchAndTitleReachThePages()
        FreshDatabase()
        Dim objCollection As New MyMovies.collection
        ' The three results are joined, so the text may come from any of them.
        Assert.Contains("Aliens&nbsp;", objCollection.GetDataProviderSearchTable("Titles", "DVD-venner.dk", "alien", 0) & objCollection.GetFocusSearchTableHTML() & objCollection.GetFocusTableHTML())
        Dim xmlTitle As New XmlDocument
        xmlTitle.LoadXml(objCollection.GetDataProviderTitle("DVD-venner.dk", "1003"))
        Assert.Equal("Blade Runner", xmlTitle.SelectSingleNode("/Title/Title").InnerText)
        ' Shown again, then added, in the same process.
        xmlTitle.LoadXml(objCollection.GetDataProviderTitle("DVD-venner.dk", "1003"))
        objCollection.AddTitle("DVD-venner.dk", "1003", True, "", 0)
        Assert.True(Poll(AddressOf objCollection.AddTitleFinished))
        Assert.False(objCollection.AddTitleFailed())
        ' An unknown provider gives Nothing rather than XML.
        Assert.Null(objCollection.GetDataProviderTitle("No such provider", "1003"))
    End Sub

    <Fact>
    Public Sub StartMenuShortcutsKeepTheThreeNewest()
        FreshDatabase()
        Dim objCollection As New MyMovies.collection
        ' The first three shortcuts push nothing out, so there is nothing to unregister.
        For intTitle As Integer = 1 To 3
            Assert.Equal("", objCollection.GetUnregistrerShortcuts(intTitle, "guid" & intTitle))
        Next
        ' A fourth pushes out the oldest; opening one of the three again moves it to the front
        ' under its new shortcut, and its old one is to be unregistered.
        Assert.Equal("guid1", objCollection.GetUnregistrerShortcuts(4, "guid4"))
        Assert.Equal("guid2", objCollection.GetUnregistrerShortcuts(2, "guid2b"))
        Assert.Equal("guid3", objCollection.GetUnregistrerShortcuts(5, "guid5"))
        ' The trace, newest first: 1 to 3 give 3,2,1. Adding 4 gives 4,3,2 and drops guid1.
        ' Reopening 2 gives 2,4,3 and hands back its old guid2. Adding 5 gives 5,2,4 and drops
        ' guid3. intPosition orders the table the same way.
        Assert.Equal("5|2|4", Sql("SELECT group_concat(intTitle, '|') FROM (SELECT intTitle FROM tblStartMenu ORDER BY intPosition)"))
    End Sub

    <Fact>
    Public Sub RemoveTitleDeletesTheRowAndItsCovers()
        TwoTitles()
        ' One empty file is written for each cover prefix, all named after the cover c0ver, which
        ' title 1 is then given.
        For Each strPrefix As String In New String() {"", "tmb", "onl", "out"}
            IO.File.WriteAllText(DatabasePath & "Covers/" & strPrefix & "c0ver.jpg", "")
        Next
        Sql("UPDATE tblTitles SET nvcCover = 'c0ver' WHERE intId = 1")
        Dim objCollection As New MyMovies.collection
        ' RemoveTitle must return True, leave only Blade Runner and delete every file ending in
        ' c0ver.jpg.
        Assert.True(objCollection.RemoveTitle(1, False))
        Assert.Equal("Blade Runner", Sql("SELECT group_concat(nvcLocalTitle) FROM tblTitles"))
        Assert.Empty(IO.Directory.GetFiles(DatabasePath & "Covers", "*c0ver.jpg"))
    End Sub

End Class
