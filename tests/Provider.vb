''' <summary>
''' The data provider IMDB, loaded from the install folder's Modules as mymovies.exe loads it, on
''' the stand-in web site.
''' </summary>
Public Class Provider : Inherits InstalledTest

    ''' <summary>
    ''' Builds a provider object from the main form: the form's LoadDataProviders fills its
    ''' hshDataProviders table, and the test takes one entry by its key. The form is disposed on
    ''' return, so only the provider object is used after this. TemporaryStorage gets a folder under
    ''' the install path before any search or retrieval runs. The result is declared As Object, so
    ''' every member call on it below is late-bound: a renamed member fails only when the test runs.
    ''' </summary>
    Private Shared Function LoadProvider() As Object
        Using frm As New mymovies.AddMovie
            CallPrivate(frm, "LoadDataProviders")
            Dim objProvider As Object = CType(GetPrivate(frm, "hshDataProviders"), Hashtable)("DVD-venner.dk")
            objProvider.TemporaryStorage = InstallPath & "Temp/"
            Return objProvider
        End Using
    End Function

    <Fact>
    Public Sub SearchTitleListsTheMatchingFilms()
        Dim objProvider As Object = LoadProvider()
        ' The identifier attribute of each Title, here 1002, is the key that RetrieveTitle takes
        ' in the next test.
        Dim xmlResult As XmlDocument = objProvider.SearchTitle("alien")
        Assert.Equal(2, xmlResult.SelectNodes("/Titles/Title").Count)
        Assert.Equal("Aliens - Rumvæsnerne vender tilbage", xmlResult.SelectSingleNode("/Titles/Title[@identifier = '1002']/@name").Value)
        ' A search with no hits still returns a document with its Titles root and no Title
        ' children, not Nothing, so callers can select nodes without checking for null.
        xmlResult = objProvider.SearchTitle("Casablanca")
        Assert.NotNull(xmlResult.SelectSingleNode("/Titles"))
        Assert.Equal(0, xmlResult.SelectNodes("/Titles/Title").Count)
    End Sub

    <Fact>
    Public Sub RetrieveTitleGivesEveryElementAndReleaseTitleDeletesTheCover()
        Dim objProvider As Object = LoadProvider()
        Dim xmlTitle As XmlDocument = objProvider.RetrieveTitle("1002")
        ' T returns the text of an element under /Title. A missing element makes SelectSingleNode
        ' return Nothing and InnerText throw, so each assertion through T also proves that the
        ' element exists.
        Dim T As Func(Of String, String) = Function(strPath) xmlTitle.SelectSingleNode("/Title/" & strPath).InnerText
        Assert.Equal("Aliens - Rumvæsnerne vender tilbage", T("Title"))
        Assert.Equal("Aliens", T("OriginalTitle"))
        Assert.Equal("Ripley returns to the planet with a unit of marines.", T("Description"))
        ' The release date is compared in the current culture's short date pattern, so this passes
        ' on any locale only if the provider formats it with that same culture.
        Assert.Equal(New Date(2003, 9, 12).ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern), T("ReleaseDate"))
        Assert.Equal("1986", T("ProductionYear"))
        Assert.Equal("137", T("RunningTime"))
        Assert.Equal("10", T("Rating"))
        Assert.Equal("R", T("MPAARating/Value"))
        ' The description is empty but must still be present, since T throws on a missing node.
        Assert.Equal("", T("MPAARating/Description"))
        Assert.Equal("Action", T("Genres/Genre"))
        ' Persons carry Role, Name and Identifier as attributes and the character as a child
        ' element.
        Assert.Equal("nm0000116", xmlTitle.SelectSingleNode("/Title/Persons/Person[@Role = 'Director' and @Name = 'James Cameron']/@Identifier").Value)
        Assert.Equal("Hicks", T("Persons/Person[@Role = 'Actor' and @Identifier = 'nm0000299']/Character"))
        Assert.Equal(2, xmlTitle.SelectNodes("/Title/Persons/Person[@Role = 'Actor']").Count)
        Assert.Equal("http://www.videodetective.net/stream/10002.wmv", T("Trailers/Trailer/StreamUrl"))
        ' Location is a local file path. Image.FromFile proves the cover was downloaded as a 300 x
        ' 420 JPEG, and Using disposes the image before ReleaseTitle deletes the file.
        Dim strCover As String = T("Images/Image[@Type = 'FrontCover']/Location")
        Using imgCover As Image = Image.FromFile(strCover)
            Assert.Equal(New Size(300, 420), imgCover.Size)
            Assert.Equal(Imaging.ImageFormat.Jpeg.Guid, imgCover.RawFormat.Guid)
        End Using
        ' After a retrieval, the progress members report the finished state: completed, 100
        ' percent and the closing description.
        Assert.True(objProvider.ProcessCompleted)
        Assert.Equal(100, objProvider.ProcessCompletePercentage)
        Assert.Equal("Download færdig.", objProvider.CurrentProcessDescription)

        objProvider.ReleaseTitle("1002")
        Assert.False(IO.File.Exists(strCover))
    End Sub

    <Fact>
    Public Sub TitleWithoutMoreInfoHasDefaultsAndAnUnknownTitleIsNothing()
        Dim objProvider As Object = LoadProvider()
        ' This title has no further details: the running time falls back to "0", the rating to
        ' "Unrated", and Persons and Images are present but empty.
        Dim xmlTitle As XmlDocument = objProvider.RetrieveTitle("1003")
        Assert.Equal("Blade Runner", xmlTitle.SelectSingleNode("/Title/Title").InnerText)
        Assert.Equal("0", xmlTitle.SelectSingleNode("/Title/RunningTime").InnerText)
        Assert.Equal("Unrated", xmlTitle.SelectSingleNode("/Title/MPAARating/Value").InnerText)
        Assert.Equal(0, xmlTitle.SelectNodes("/Title/Persons/Person").Count)
        Assert.Equal(0, xmlTitle.SelectNodes("/Title/Images/Image").Count)

        ' An identifier the site does not know gives Nothing instead of an exception, and the
        ' process still reads as completed.
        Assert.Null(objProvider.RetrieveTitle("9999"))
        Assert.True(objProvider.ProcessCompleted)
    End Sub

    <Fact>
    Public Sub RetrievePersonGivesHeadshotAndBiographyAndReleasePersonDeletesIt()
        Dim objProvider As Object = LoadProvider()
        ' Person retrieval works like title retrieval: a name, a biography that ends in CRLF, and
        ' a headshot file that ReleasePerson deletes.
        Dim xmlPerson As XmlDocument = objProvider.RetrievePerson("nm0000244")
        Assert.Equal("Sigourney Weaver", xmlPerson.SelectSingleNode("/Person/Name").InnerText)
        Assert.Equal("Sigourney Weaver was born in New York in 1949." & vbCrLf, xmlPerson.SelectSingleNode("/Person/Biography").InnerText)
        Dim strHeadshot As String = xmlPerson.SelectSingleNode("/Person/Images/Image[@Type = 'Headshot']/Location").InnerText
        ' The image is disposed before ReleasePerson, so the headshot file is not held open when
        ' it is deleted.
        Using imgHeadshot As Image = Image.FromFile(strHeadshot)
            Assert.Equal(New Size(100, 140), imgHeadshot.Size)
        End Using

        objProvider.ReleasePerson("nm0000244")
        Assert.False(IO.File.Exists(strHeadshot))
    End Sub

End Class
