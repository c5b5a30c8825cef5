''' <summary>
''' mymovies.exe's title jobs: search, pick a result, covers, add, edit, update, delete, actors.
''' The folder and file dialogs are stood aside by calling the handler's next step.
''' </summary>
Public Class Titles : Inherits InstalledTest

    ''' <summary>
    ''' Types the text into the search box and runs the search button's handler. The string returned
    ''' is whatever Answering reports as shown, which is empty when no message appears.
    ''' </summary>
    Private Shared Function Search(ByVal frm As Form, ByVal strText As String) As String
        frm.Controls("txtSearch").Text = strText
        Return Answering(Sub() CallPrivate(frm, "btnSearch_Click", Nothing, EventArgs.Empty))
    End Function

    Private Shared Sub Pick(ByVal frm As Form, ByVal strSearch As String, ByVal intIndex As Integer)
        Search(frm, strSearch)
        ' Setting SelectedIndex is what loads the chosen result. No handler is called directly, so
        ' the list's own selection change does the work.
        CType(frm.Controls("lstResults"), ListBox).SelectedIndex = intIndex
    End Sub

    Private Shared Function Count(ByVal strSql As String) As Long
        ' Sql returns COUNT results as an object, which CLng turns into the Long that the
        ' assertions compare with.
        Return CLng(Sql(strSql))
    End Function

    <Fact>
    Public Sub SearchListsResultsLoadsASingleHitAndNeedsTwoCharacters()
        FreshDatabase()
        Using frm As Form = MainWindow()
            ' Two hits are only listed and leave the title fields empty. The single hit for
            ' "blade" loads straight into them, and a one-character search is refused with a
            ' message.
            Search(frm, "alien")
            Assert.Equal(New Object() {"Alien", "Aliens - Rumvæsnerne vender tilbage"}, CType(frm.Controls("lstResults"), ListBox).Items.Cast(Of Object).ToArray())
            ' The status panel is a field of the form, not a control, so it is read through Field.
            Assert.Equal("Found 2 titles matching 'alien'.", CType(Field(frm, "sbpStatus"), StatusBarPanel).Text)
            Assert.Equal("", frm.Controls("txtLocalTitle").Text)

            Search(frm, "blade")
            Assert.Equal("Blade Runner", frm.Controls("txtLocalTitle").Text)

            Assert.Equal("Please type at least two characters to search for." & vbLf, Search(frm, "a"))
        End Using
    End Sub

    <Fact>
    Public Sub PickingAResultLoadsTheTitle()
        FreshDatabase()
        Using frm As Form = MainWindow()
            ' Index 1 is the second of the two "alien" results.
            Pick(frm, "alien", 1)
            Assert.Equal("Aliens - Rumvæsnerne vender tilbage", frm.Controls("txtLocalTitle").Text)
            Assert.Equal("Aliens", frm.Controls("txtOriginalTitle").Text)
            Assert.Equal("1986", frm.Controls("txtProductionYear").Text)
            Assert.Equal(New Date(2003, 9, 12).ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern), frm.Controls("txtDVDRelease").Text)
            Assert.Equal("10", frm.Controls("txtRating").Text)
            Assert.Equal("137", frm.Controls("txtRuntime").Text)
            Assert.Equal("Ripley returns to the planet with a unit of marines.", frm.Controls("txtDescription").Text)
            Assert.Equal("R", frm.Controls("cmbMPAARating").Text)
            Assert.Equal("Action", frm.Controls("txtGenre").Text)
            Assert.Equal("http://www.videodetective.net/stream/10002.wmv", frm.Controls("txtTrailerUrl").Text)
            Assert.Equal("James Cameron", frm.Controls("txtDirector").Text)
            Assert.Equal(New Object() {"Sigourney Weaver", "Michael Biehn"}, CType(frm.Controls("lstActors"), ListBox).Items.Cast(Of Object).ToArray())
            ' The characters are kept in aryActorCharacters in the same order as the names in
            ' lstActors.
            Assert.Equal(New Object() {"Ripley", "Hicks"}, CType(Field(frm, "aryActorCharacters"), ArrayList).ToArray())
            Assert.Equal(New Size(300, 420), CType(frm.Controls("picCover"), PictureBox).Image.Size)
        End Using
    End Sub

    <Fact>
    Public Sub SelectCoverShowsTheFileAndSearchesForItsFolder()
        FreshDatabase()
        ' The cover sits in a folder named Alien, and selecting that file makes the folder's name
        ' the search text.
        IO.Directory.CreateDirectory(Root & "films/Alien")
        Using bmp As New Bitmap(30, 40)
            bmp.Save(Root & "films/Alien/cover.png", Imaging.ImageFormat.Png)
        End Using
        Using frm As Form = MainWindow()
            ' Answering fills the form's OpenCoverFile dialog with the file path instead of
            ' showing it.
            Answering(Sub() CallPrivate(frm, "btnSelectCover_Click", Nothing, EventArgs.Empty), strInput:=Root & "films/Alien/cover.png", dlgFile:=Field(frm, "OpenCoverFile"))
            Assert.Equal(New Size(30, 40), CType(frm.Controls("picCover"), PictureBox).Image.Size)
            Assert.Equal("Alien", frm.Controls("txtSearch").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ImportCoverTakesTheDialogsSearchText()
        FreshDatabase()
        Using frm As Form = MainWindow()
            ' Import Cover asks for its search text in an input box, which Answering fills with
            ' "Alien".
            Answering(Sub() CallPrivate(frm, "btnImportCover_Click", Nothing, EventArgs.Empty), strInput:="Alien")
            Assert.Equal("Alien", frm.Controls("txtSearch").Text)
        End Using
    End Sub

    <Fact>
    Public Sub AWideCoverIsFittedToTheThumbnailWidth()
        FreshDatabase()
        Using frm As Form = MainWindow()
            Search(frm, "blade")
            ' As Select Cover and Import Cover leave it.
            CType(frm.Controls("picCover"), PictureBox).Image = New Bitmap(400, 200)
            ' AddTitle is called directly, with the folder and 0, bypassing the button's checks.
            CallPrivate(frm, "AddTitle", "/films/Blade Runner", 0)
            ' The thumbnail is fitted by width: 400 x 200 scaled by 100/400 = 0.25 gives 100 x 50.
            ' The columns keep the original size, 400 x 200.
            Using img As Image = Image.FromFile(DatabasePath & "Covers/tmb" & Sql("SELECT nvcCover FROM tblTitles") & ".jpg")
                Assert.Equal(New Size(100, 50), img.Size)
            End Using
            Assert.Equal("400|200", Sql("SELECT intCoverWidth || '|' || intCoverHeight FROM tblTitles"))
        End Using
    End Sub

    <Fact>
    Public Sub AddingOnlineStoresTheTitleCoversPersonsCertificationAndGenre()
        FreshDatabase()
        Using frm As Form = MainWindow()
            Pick(frm, "alien", 1)
            CallPrivate(frm, "AddTitle", "/films/Aliens", 0)

            ' bitOnline holds -1, the value of VB True, for an online title with disc number 0.
            ' The release date is stored as yyyy-mm-dd.
            Assert.Equal("/films/Aliens|-1|0|137|1986|2003-09-12", Sql("SELECT nvcFolder || '|' || bitOnline || '|' || intOfflineNumber || '|' || intRuntime || '|' || intProductionYear || '|' || datDVDRelease FROM tblTitles"))
            Assert.Equal("R", Sql("SELECT tblCertifications.nvcName FROM tblTitles, tblCertifications WHERE tblCertifications.intID = intCertification"))
            Assert.Equal("Action", Sql("SELECT nvcName FROM tblGenres, tblTitleGenre WHERE tblGenres.intId = intGenre"))
            Assert.Equal("James Cameron", Sql("SELECT tblDirectors.nvcName FROM tblTitles, tblDirectors WHERE tblDirectors.intId = intDirector"))
            ' The characters are sorted in a subquery first, since group_concat alone gives no
            ' defined order.
            Assert.Equal("Hicks,Ripley", Sql("SELECT group_concat(nvcCharacter) FROM (SELECT nvcCharacter FROM tblTitleActor ORDER BY nvcCharacter)"))
            ' The director's photo file and biography come from a person retrieval made while
            ' adding.
            Dim strPhoto As String = Sql("SELECT nvcImage FROM tblDirectors")
            Assert.True(IO.File.Exists(DatabasePath & "Photos/" & strPhoto & ".jpg"))
            Assert.Equal("James Cameron was born in Kapuskasing in 1954." & vbCrLf, Sql("SELECT ntxBiography FROM tblDirectors"))

            ' The cover set: the cover, and its thumbnail and the online and out-of-house badges
            ' fitted into 100 x 140.
            Dim strCover As String = Sql("SELECT nvcCover FROM tblTitles")
            ' A 300 x 420 cover scaled by 1/3 gives exactly 100 x 140, so each of the three
            ' smaller images fills the box.
            For Each strPrefix As String In New String() {"tmb", "onl", "out"}
                Using img As Image = Image.FromFile(DatabasePath & "Covers/" & strPrefix & strCover & ".jpg")
                    Assert.Equal(New Size(100, 140), img.Size)
                End Using
            Next
            Using img As Image = Image.FromFile(DatabasePath & "Covers/" & strCover & ".jpg")
                Assert.Equal(New Size(300, 420), img.Size)
            End Using
            Assert.Equal(New Object() {"Aliens - Rumvæsnerne vender tilbage"}, CType(frm.Controls("cmbMovies"), ComboBox).Items.Cast(Of Object).ToArray())
            Assert.Equal("Titles: 1", CType(Field(frm, "sbpTotalMovies"), StatusBarPanel).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ATitleKeepsNoneOfThePreviousTitles()
        FreshDatabase()
        Using frm As Form = MainWindow()
            Pick(frm, "alien", 0)
            CallPrivate(frm, "AddTitle", "/films/Alien", 0)
            Search(frm, "blade")
            CallPrivate(frm, "AddTitle", "/films/Blade Runner", 0)
            ' In SQLite, || with NULL gives NULL. A result of "|" therefore shows that the
            ' director name and cover are both empty strings, and that nothing from the earlier
            ' Alien title was carried over.
            Assert.Equal("|", Sql("SELECT tblDirectors.nvcName || '|' || nvcCover FROM tblTitles, tblDirectors WHERE tblDirectors.intId = intDirector AND nvcLocalTitle = 'Blade Runner'"))

            ' A title typed by hand has the director typed and no provider's id.
            Field(frm, "txtLocalTitle").Text = "Holiday Film"
            Field(frm, "txtDirector").Text = "Jane Doe"
            ' An empty folder and no retrieved title: every value comes from what was typed into
            ' the form.
            CallPrivate(frm, "AddTitle", "", 0)
            ' The typed name is stored both in nvcDirector and as a director row, and the provider
            ' id stays empty.
            Assert.Equal("Jane Doe|Jane Doe|", Sql("SELECT nvcDirector || '|' || tblDirectors.nvcName || '|' || tblTitles.nvcDataProviderId FROM tblTitles, tblDirectors WHERE tblDirectors.intId = intDirector AND nvcLocalTitle = 'Holiday Film'"))
        End Using
    End Sub

    <Fact>
    Public Sub AddingOfflineAsksForANumericDiscNumberAndALocalTitle()
        FreshDatabase()
        Using frm As Form = MainWindow()
            Pick(frm, "alien", 0)
            ' An offline title needs a disc number from the input box. "x" is refused and no row
            ' is written, while "3" is stored with bitOnline 0.
            CType(frm.Controls("rbtOffline"), RadioButton).Checked = True
            Dim Add As Action = Sub() CallPrivate(frm, "btnAddTitle_Click", Nothing, EventArgs.Empty)
            Assert.Equal("The disc number must be a number." & vbLf, Answering(Add, strInput:="x"))
            Assert.Equal(0L, Count("SELECT COUNT(*) FROM tblTitles"))

            Answering(Add, strInput:="3")
            Assert.Equal("0|3", Sql("SELECT bitOnline || '|' || intOfflineNumber FROM tblTitles"))

            ' The local title is empty after the successful add, so the next Add asks for one
            ' instead of storing a row.
            Assert.Equal("Please enter a local title." & vbLf, Answering(Add))
        End Using
    End Sub

    <Fact>
    Public Sub ACertificationMissingFromTheDatabaseIsAdded()
        ' The R certification is removed before the form starts. Adding a title rated R inserts it
        ' again, which brings the count back to 6.
        FreshDatabase("DELETE FROM tblCertifications WHERE nvcName = 'R'")
        Using frm As Form = MainWindow()
            Pick(frm, "alien", 0)
            CallPrivate(frm, "AddTitle", "/films/Alien", 0)
            Assert.Equal("R", Sql("SELECT tblCertifications.nvcName FROM tblTitles, tblCertifications WHERE tblCertifications.intID = intCertification"))
            Assert.Equal(6L, Count("SELECT COUNT(*) FROM tblCertifications"))
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownGenreIsRefused()
        FreshDatabase()
        Using frm As Form = MainWindow()
            Pick(frm, "alien", 0)
            ' Genres are separated by "|". A known genre is stored and an unknown one is reported
            ' and dropped, while the title itself is still added.
            frm.Controls("txtGenre").Text = "Science-Fiction|Space Opera"
            Dim strShown As String = Answering(Sub() CallPrivate(frm, "AddTitle", "/films/Alien", 0))
            Assert.Equal("The genre 'Space Opera' is not a valid genre. The genre won't be stored." & vbLf, strShown)
            Assert.Equal("Science-Fiction", Sql("SELECT group_concat(nvcName) FROM tblGenres, tblTitleGenre WHERE tblGenres.intId = intGenre"))
        End Using
    End Sub

    <Fact>
    Public Sub EditingUpdatesCancelsAndDeletesATitle()
        FreshDatabase()
        Using frm As Form = MainWindow()
            Pick(frm, "alien", 1)
            CallPrivate(frm, "AddTitle", "/films/Aliens", 0)
            Dim cmbMovies As ComboBox = frm.Controls("cmbMovies")

            ' Choosing a stored title loads it and switches the form to edit mode, where the
            ' button reads "Update title".
            cmbMovies.SelectedIndex = 0
            Assert.Equal("Aliens", frm.Controls("txtOriginalTitle").Text)
            Assert.Equal("Update title", frm.Controls("btnAddTitle").Text)
            frm.Controls("txtRating").Text = "6"
            frm.Controls("txtGenre").Text = "Action|Drama"
            CType(frm.Controls("rbtOffline"), RadioButton).Checked = True
            ' Going offline during an edit asks for the disc number again. The genres are then
            ' replaced, not appended, which leaves exactly Action and Drama.
            Answering(Sub() CallPrivate(frm, "btnAddTitle_Click", Nothing, EventArgs.Empty), strInput:="2")
            Assert.Equal("6|2|0", Sql("SELECT intRating || '|' || intOfflineNumber || '|' || bitOnline FROM tblTitles"))
            Assert.Equal("Action,Drama", Sql("SELECT group_concat(nvcName) FROM (SELECT nvcName FROM tblGenres, tblTitleGenre WHERE tblGenres.intId = intGenre ORDER BY nvcName)"))

            cmbMovies.SelectedIndex = 0
            ' Cancel clears both the selection and the fields and returns the form to add mode.
            CallPrivate(frm, "btnCancelEdit_Click", Nothing, EventArgs.Empty)
            Assert.Equal(-1, cmbMovies.SelectedIndex)
            Assert.Equal("Add title", frm.Controls("btnAddTitle").Text)
            Assert.Equal("", frm.Controls("txtLocalTitle").Text)

            cmbMovies.SelectedIndex = 0
            Dim strCover As String = Sql("SELECT nvcCover FROM tblTitles")
            ' Deleting asks for confirmation. On Yes it removes the title, its actor links and
            ' every cover file whose name contains the cover key; the * pattern also catches the
            ' tmb, onl and out prefixes.
            Assert.Equal("Do you want to delete the title 'Aliens - Rumvæsnerne vender tilbage'?" & vbLf, _
                Answering(Sub() CallPrivate(frm, "btnDeleteTitle_Click", Nothing, EventArgs.Empty), DialogResult.Yes))
            Assert.Equal(0L, Count("SELECT COUNT(*) FROM tblTitles"))
            Assert.Equal(0L, Count("SELECT COUNT(*) FROM tblTitleActor"))
            Assert.Empty(IO.Directory.GetFiles(DatabasePath & "Covers", "*" & strCover & ".jpg"))
            Assert.Equal(0, cmbMovies.Items.Count)

            ' A title whose cover is NULL is deleted too.
            Search(frm, "blade")
            CallPrivate(frm, "AddTitle", "", 0)
            ' A NULL cover must not stop the delete that follows.
            Sql("UPDATE tblTitles SET nvcCover = NULL")
            cmbMovies.SelectedIndex = 0
            Answering(Sub() CallPrivate(frm, "btnDeleteTitle_Click", Nothing, EventArgs.Empty), DialogResult.Yes)
            Assert.Equal(0L, Count("SELECT COUNT(*) FROM tblTitles"))
        End Using
    End Sub

    <Fact>
    Public Sub ActorsAreRenamedAddedAndRemoved()
        FreshDatabase()
        Using frm As Form = MainWindow()
            Pick(frm, "alien", 1)
            Dim lstActors As ListBox = frm.Controls("lstActors")
            Dim AddEdit As Action = Sub() CallPrivate(frm, "btnAddEditActor_Click", Nothing, EventArgs.Empty)
            Dim Remove As Action = Sub() CallPrivate(frm, "btnRemove_Click", Nothing, EventArgs.Empty)

            ' Selecting an actor copies the name into txtActor, and AddEdit then renames that
            ' entry. The second call appends instead, so the rename leaves no actor selected. The
            ' empty-name message that follows shows that txtActor is also cleared after an add.
            lstActors.SelectedIndex = 1
            Assert.Equal("Michael Biehn", frm.Controls("txtActor").Text)
            frm.Controls("txtActor").Text = "Bill Paxton"
            AddEdit()
            frm.Controls("txtActor").Text = "Lance Henriksen"
            AddEdit()
            Assert.Equal(New Object() {"Sigourney Weaver", "Bill Paxton", "Lance Henriksen"}, lstActors.Items.Cast(Of Object).ToArray())
            Assert.Equal("Please enter the name of the actor." & vbLf, Answering(AddEdit))

            lstActors.SelectedIndex = 0
            Remove()
            Assert.Equal(New Object() {"Bill Paxton", "Lance Henriksen"}, lstActors.Items.Cast(Of Object).ToArray())
            ' aryActorIdentifiers stays in step with the list, so removing one actor leaves two
            ' identifiers. The next Remove, with nothing selected, gets a message, so a removal
            ' leaves no actor selected.
            Assert.Equal(2, CType(Field(frm, "aryActorIdentifiers"), ArrayList).Count)
            Assert.Equal("Please select the actor to remove." & vbLf, Answering(Remove))
        End Using
    End Sub

End Class
