''' <summary>
''' UpgradeDatabase when mymovies.exe starts, from a database of the first version,
''' through every step to the current one.
''' </summary>
Public Class Upgrade : Inherits InstalledTest

    ''' <summary>
    ''' Stored as the actor's photo name, this bare GUID is the form the first versions used, with
    ''' no extension.
    ''' </summary>
    Private Const Guid As String = "0b5e4b9e-6a53-4a63-9f4e-2f1c3c2b7a10"
    ''' <summary>
    ''' This is the cover name already converted by an interrupted cover step. Its file sits in
    ''' NewCovers before the upgrade and must be in Covers after it.
    ''' </summary>
    Private Const CoverGuid As String = "7c1d2e3f-4a5b-4c6d-8e7f-9a0b1c2d3e4f"

    <Fact>
    Public Sub AFirstVersionDatabaseIsBroughtStepByStepToTheCurrentVersion()
        FreshDatabase()
        ' Removing every mymovies.mdb* file leaves the tables created below as the whole
        ' first-version database.
        For Each strFile As String In IO.Directory.GetFiles(DatabasePath, "mymovies.mdb*")
            IO.File.Delete(strFile)
        Next
        ' The suffix ends in ", " so it separates columns. The last column of each table is
        ' therefore written without it.
        Const T As String = " TEXT COLLATE NOCASE, "
        Sql("CREATE TABLE tblTitles (intId INTEGER PRIMARY KEY AUTOINCREMENT, nvcLocalTitle" & T & "nvcOriginalTitle" & T & "ntxDescription" & T & "nvcDirector" & T & _
            "intDirector INTEGER, intProductionYear INTEGER, datDVDRelease DATETIME, intRating INTEGER, intRuntime INTEGER, nvcFolder" & T & "nvcCover" & T & _
            "intCoverWidth INTEGER, intCoverHeight INTEGER, bitOnline BIT, intOfflineNumber INTEGER, bitWatched BIT, nvcUrl" & T & "intGenre INTEGER)")
        For Each strTable As String In New String() {"tblActors", "tblDirectors"}
            Sql("CREATE TABLE " & strTable & " (intId INTEGER PRIMARY KEY AUTOINCREMENT, nvcName" & T & "nvcImage" & T & "intImageWidth INTEGER, intImageHeight INTEGER, nvcUrl" & T & "nvcImageUrl TEXT)")
        Next
        Sql("CREATE TABLE tblTitleActor (intID INTEGER PRIMARY KEY AUTOINCREMENT, intTitle INTEGER, intActor INTEGER)")
        Sql("CREATE TABLE tblGenres (intId INTEGER PRIMARY KEY AUTOINCREMENT, nvcName TEXT COLLATE NOCASE)")
        Sql("INSERT INTO tblGenres (nvcName) VALUES ('Sci-Fi')")
        Sql("INSERT INTO tblDirectors (nvcName, nvcImage, intImageWidth, intImageHeight, nvcUrl, nvcImageUrl) VALUES ('Ridley Scott', 'ridley.jpg', 50, 70, 'http://www.imdb.com/name/nm0000631', '')")
        Sql("INSERT INTO tblActors (nvcName, nvcImage, intImageWidth, intImageHeight, nvcUrl, nvcImageUrl) VALUES ('Sigourney Weaver', '" & Guid & "', 50, 70, 'http://www.imdb.com/name/nm0000244', '')")
        Sql("INSERT INTO tblTitles (nvcLocalTitle, nvcOriginalTitle, ntxDescription, nvcDirector, intDirector, intProductionYear, intRating, intRuntime, nvcFolder, nvcCover, intCoverWidth, intCoverHeight, bitOnline, intOfflineNumber, bitWatched, nvcUrl, intGenre) " & _
            "VALUES ('Alien', 'Alien', 'In space.', 'Ridley Scott', 1, 0, -1, -1, '', '" & DatabasePath & "Covers/alien.jpg', 300, 420, 0, 1, 0, 'http://www.imdb.com/title/tt0078748', 1)")
        Sql("INSERT INTO tblTitleActor (intTitle, intActor) VALUES (1, 1)")
        ' A cover that a run of the cover step, stopped partway, already converted into NewCovers.
        Sql("INSERT INTO tblTitles (nvcLocalTitle, nvcCover, intCoverWidth, intCoverHeight, bitOnline, intOfflineNumber, bitWatched, nvcUrl, intGenre) VALUES ('Aliens', '" & CoverGuid & "', 30, 42, 0, 2, 0, '', 1)")
        IO.Directory.CreateDirectory(DatabasePath & "NewCovers")
        ' The photos as the first versions stored them: a file name and a bare GUID.
        For Each strFile As String In New String() {"Photos/ridley.jpg", "Photos/" & Guid, "Covers/alien.jpg", "NewCovers/" & CoverGuid & ".jpg"}
            ' Each photo is a real 30 x 42 JPEG, so the upgrade can open and convert it.
            Using bmp As New Bitmap(30, 42)
                bmp.Save(DatabasePath & strFile, Imaging.ImageFormat.Jpeg)
            End Using
        Next

        ' The window's start upgrades it; each step announces itself in a message box, and no
        ' photo is missing, so nothing asks.
        Dim frm As Form = Nothing
        ' Answering returns the text of the message boxes shown while MainWindow starts and runs
        ' the upgrade. That text is checked for the missing-photos question.
        Dim strShown As String = Answering(Sub() frm = MainWindow())
        frm.Close()
        Assert.DoesNotContain("photos could not be found", strShown)

        Assert.Equal(18L, CLng(Sql("SELECT intVersion FROM tblDatabase")))
        Assert.Equal("http://www.videodetective.net/stream/10001.wmv|R|1900|0|0|IMDB.com|tt0078748 ", _
            Sql("SELECT nvcTrailerUrl || '|' || tblCertifications.nvcName || '|' || intProductionYear || '|' || intRuntime || '|' || intRating || '|' || nvcDataProvider || '|' || nvcDataProviderId FROM tblTitles, tblCertifications WHERE tblCertifications.intId = intCertification"))
        Assert.Equal("Ripley", Sql("SELECT nvcCharacter FROM tblTitleActor"))
        Assert.Equal("Science-Fiction", Sql("SELECT nvcName FROM tblGenres, tblTitleGenre WHERE tblGenres.intId = intGenre"))
        Assert.Contains("Ridley Scott was born", CStr(Sql("SELECT ntxBiography FROM tblDirectors")))
        ' Four JPEG files whose names end in the first title's new cover value are expected in
        ' Covers.
        Assert.Equal(4, IO.Directory.GetFiles(DatabasePath & "Covers", "*" & Sql("SELECT nvcCover FROM tblTitles") & ".jpg").Length)
        Assert.Equal(CoverGuid, Sql("SELECT nvcCover FROM tblTitles WHERE nvcLocalTitle = 'Aliens'"))
        Assert.True(IO.File.Exists(DatabasePath & "Covers/" & CoverGuid & ".jpg"))
        For Each strTable As String In New String() {"tblActors", "tblDirectors"}
            ' After the upgrade, each photo name with ".jpg" appended must name an existing file
            ' in Photos. This covers both the old file name and the bare GUID.
            Assert.True(IO.File.Exists(DatabasePath & "Photos/" & Sql("SELECT nvcImage FROM " & strTable) & ".jpg"), strTable)
        Next
        ' The certification sort values are expected to run 1 to 6 with no gaps.
        Assert.Equal("1|2|3|4|5|6", Sql("SELECT group_concat(intSort, '|') FROM (SELECT intSort FROM tblCertifications ORDER BY intSort)"))
        ' nvcUrl no longer exists in tblTitles after the upgrade, so selecting it must fail.
        Assert.ThrowsAny(Of Exception)(Function() Sql("SELECT nvcUrl FROM tblTitles"))
    End Sub

End Class
