' Adds search, title loading and helper code to the AddMovie form: a typed query goes to the data
' provider picked in cmbProvider, the matches fill lstResults, and choosing one lets LoadData
' fetch the full title on a worker thread and copy its fields into the edit controls. Localized
' status and error texts come from an XML file that is loaded on first use and chosen by the
' Language setting in mymovies.exe.config. The same config file is read and rewritten by
' GetConfiguration and SetConfiguration. The remaining functions clean up HTML-laden text taken
' from provider data.
Imports System.Xml

Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

#Region " Localization "

    ''' <summary>
    ''' Looks up the str element whose id attribute equals intStringId, loading the localization
    ''' document first if needed; a missing entry yields "Localization failed: " followed by the id
    ''' instead of an empty string.
    ''' </summary>
    Private Function LocalizationString(ByVal intStringId As Integer)

        ' Loading is lazy, and because a failed load leaves xmlLocalization as Nothing, every
        ' later call tries to load the file again.
        If xmlLocalization Is Nothing Then
            InitializeLocalization()
        End If

        If xmlLocalization IsNot Nothing Then
            Dim xmlEntry As XmlNode = xmlLocalization.SelectSingleNode("/localization/str[@id = '" & intStringId & "']")
            If xmlEntry IsNot Nothing Then
                Return xmlEntry.InnerText
            Else
                ' The same fallback text is used whether the id is absent or no document could be
                ' loaded, so callers always get a string to show.
                Return "Localization failed: " & intStringId
            End If
        Else
            Return "Localization failed: " & intStringId
        End If

    End Function

    ''' <summary>
    ''' Builds the path from the install folder and the language code, so language "en" reads
    ''' Localization\localization_en.xml.
    ''' </summary>
    Private Sub InitializeLocalization()

        Dim strLanguage As String = LocalizationLanguage()

        Try
            xmlLocalization = New System.Xml.XmlDocument
            ' Setting XmlResolver to Nothing stops the parser from fetching DTDs or external
            ' entities named in the file.
            xmlLocalization.XmlResolver = Nothing
            xmlLocalization.Load(GetInstallPath() & "Localization\localization_" & strLanguage & ".xml")
        Catch e As Exception
            ' Any load or parse error is swallowed and leaves no document, which
            ' LocalizationString turns into its fallback text.
            xmlLocalization = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Reads the value attribute of the appSettings entry whose key is Language; both a missing
    ''' entry and a missing attribute give "en".
    ''' </summary>
    Private Function LocalizationLanguage()

        Dim xmlConfiguration As New XmlDocument
        xmlConfiguration.XmlResolver = Nothing
        xmlConfiguration.Load(GetInstallPath() & "mymovies.exe.config")

        Dim xmlEntry As XmlNode = xmlConfiguration.SelectSingleNode("configuration/appSettings/add[@key = 'Language']")
        If xmlEntry IsNot Nothing Then
            Return GetNodeAttribute(xmlEntry, "value", "en")
        Else
            Return "en"

        End If

    End Function

#End Region

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click

        PerformSearch()

    End Sub

    ''' <summary>
    ''' Loads the config file, writes the pair and saves it again on every call. An existing key has
    ''' its value replaced, a new key gets an add element appended under appSettings, and if
    ''' appSettings is absent the file is saved unchanged.
    ''' </summary>
    Public Function SetConfiguration(ByVal strName As String, ByVal strValue As String)

        Dim xmlConfiguration As New XmlDocument
        xmlConfiguration.XmlResolver = Nothing
        xmlConfiguration.Load(GetInstallPath() & "mymovies.exe.config")

        Dim xmlEntry As XmlNode = xmlConfiguration.SelectSingleNode("configuration/appSettings/add[@key = '" & strName & "']")
        If xmlEntry IsNot Nothing Then
            SetNodeAttribute(xmlEntry, "key", strName)
            SetNodeAttribute(xmlEntry, "value", strValue)
        Else
            Dim xmlParentNode As XmlNode = xmlConfiguration.SelectSingleNode("configuration/appSettings")
            If xmlParentNode IsNot Nothing Then
                xmlEntry = xmlConfiguration.CreateElement("add")
                SetNodeAttribute(xmlEntry, "key", strName)
                SetNodeAttribute(xmlEntry, "value", strValue)

                xmlParentNode.AppendChild(xmlEntry)
            End If
        End If

        ' The whole document is written back, so any other settings in the file are kept as they
        ' were loaded.
        xmlConfiguration.Save(GetInstallPath() & "mymovies.exe.config")

    End Function

    ''' <summary>
    ''' Returns the value attribute for strName, or Nothing when the key is absent, since Nothing is
    ''' also passed as the attribute fallback.
    ''' </summary>
    Public Function GetConfiguration(ByVal strName As String) As String

        Dim xmlConfiguration As New XmlDocument
        xmlConfiguration.XmlResolver = Nothing
        xmlConfiguration.Load(GetInstallPath() & "mymovies.exe.config")

        Dim xmlEntry As XmlNode = xmlConfiguration.SelectSingleNode("configuration/appSettings/add[@key = '" & strName & "']")
        If xmlEntry IsNot Nothing Then
            Return GetNodeAttribute(xmlEntry, "value", Nothing)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Runs a title search with the selected provider and rebuilds the result list; bolAutoLoad
    ''' controls whether a lone match is selected automatically.
    ''' </summary>
    Private Sub PerformSearch(Optional ByVal bolAutoLoad As Boolean = True)

        ' Queries shorter than two characters are rejected with a localized message and no
        ' provider is called.
        If Len(txtSearch.Text) > 1 Then
            If cmbProvider.SelectedIndex <> -1 Then
                strDataProviderName = CType(cmbProvider.Items(cmbProvider.SelectedIndex), String)
                If strDataProviderName IsNot Nothing Then

                    ' The chosen provider is stored as LastDataProvider before the search runs, so
                    ' it is recorded even if the search fails.
                    SetConfiguration("LastDataProvider", strDataProviderName)

                    Dim objDataProvider As Object
                    objDataProvider = hshDataProviders(cmbProvider.Items(cmbProvider.SelectedIndex))

                    If objDataProvider IsNot Nothing Then
                        ' aryMovieIds and lstResults.Items are kept in step by index, which
                        ' LoadData relies on when it maps lstResults.SelectedIndex to a provider
                        ' identifier.
                        aryMovieIds.Clear()
                        lstResults.Items.Clear()

                        ' objDataProvider is typed as Object, so SearchTitle, LastError and the
                        ' other provider members are resolved by late binding at run time.
                        Dim xmlResults As XmlDocument = objDataProvider.SearchTitle(txtSearch.Text)
                        If xmlResults IsNot Nothing Then
                            Dim nodeNodes As XmlNodeList = xmlResults.SelectNodes("Titles/Title")
                            For Each nodeNode As XmlNode In nodeNodes
                                Dim strTitle As String = GetNodeAttribute(nodeNode, "name", Nothing)
                                Dim strIdentifier As String = GetNodeAttribute(nodeNode, "identifier", Nothing)

                                aryMovieIds.Add(strIdentifier)
                                lstResults.Items.Add(strTitle)

                            Next

                            ' The localized text takes %1 as the number of results and %2 as the
                            ' query, e.g. 3 matches for "alien" fill those slots with 3 and alien.
                            sbpStatus.Text = Replace(Replace(LocalizationString(10041), "%1", lstResults.Items.Count), "%2", txtSearch.Text)

                            If bolAutoLoad = True Then
                                ' Only exactly one result is selected automatically; with several
                                ' the user must pick one, and with none nothing is selected.
                                If lstResults.Items.Count = 1 Then
                                    lstResults.SelectedIndex = 0
                                End If
                            End If
                        Else
                            ' A Nothing result counts as a provider failure, and the provider's
                            ' LastError text is shown instead of a count.
                            MsgBox(objDataProvider.LastError)
                        End If

                    End If

                End If

            End If

        Else

            MsgBox(LocalizationString(10043))

        End If

    End Sub

    ''' <summary>
    ''' Clears the selection and then selects the item equal to strRating; with no match the combo
    ''' stays at -1, and with duplicates the last match wins.
    ''' </summary>
    Private Sub SetMPAARating(ByVal strRating As String)

        cmbMPAARating.SelectedIndex = -1

        For intIndex As Integer = 0 To cmbMPAARating.Items.Count - 1
            If cmbMPAARating.Items(intIndex) = strRating Then
                cmbMPAARating.SelectedIndex = intIndex
            End If
        Next

    End Sub

    ''' <summary>
    ''' Fetches the selected title from its provider and fills every detail control. It first clears
    ''' the cover, actors and their three parallel lists so nothing from the previous title remains.
    ''' </summary>
    Private Sub LoadData()

        picCover.Image = Nothing
        ' The cover file name is what AddTitle takes as the sign that there is a cover.
        OpenCoverFile.FileName = ""
        lstActors.Items.Clear()
        aryActorDataProviders.Clear()
        aryActorIdentifiers.Clear()
        aryActorCharacters.Clear()

        ' Both cmbProvider and lstResults must have a selection here, because their indexes are
        ' used directly to find the provider and the identifier.
        strDataProviderName = CType(cmbProvider.Items(cmbProvider.SelectedIndex), String)
        strDataProviderId = aryMovieIds(lstResults.SelectedIndex)

        Dim objDataProvider As Object
        objDataProvider = hshDataProviders(strDataProviderName)

        If objDataProvider IsNot Nothing Then
            Dim objThreadArguments As New LoadDataThreadArguments

            objThreadArguments.objDataProvider = objDataProvider
            objThreadArguments.strIdentifier = strDataProviderId

            ' The flag is reset before the worker starts so the wait loop cannot end early on a
            ' value left from an earlier load.
            objDataProvider.ProcessCompleted = False
            objDataProvider.TemporaryStorage = GetInstallPath() & "Temp" & IO.Path.DirectorySeparatorChar

            StatusBar.progressBar.Minimum = 0
            StatusBar.progressBar.Maximum = 100

            Dim thrDataLoad As New System.Threading.Thread(AddressOf objThreadArguments.Start)
            thrDataLoad.Start()

            ' The UI thread polls every 100 ms, copying the provider's description and percentage
            ' to the status bar and pumping messages with DoEvents so the form keeps repainting.
            Do While Not objDataProvider.ProcessCompleted
                sbpStatus.Text = objDataProvider.CurrentProcessDescription
                StatusBar.progressBar.Value = objDataProvider.ProcessCompletePercentage

                Application.DoEvents()
                System.Threading.Thread.Sleep(100)
            Loop
            ' The provider reports completion just before RetrieveTitle returns, so the worker is
            ' waited for until it has stored the result.
            thrDataLoad.Join()

            sbpStatus.Text = objDataProvider.CurrentProcessDescription
            StatusBar.progressBar.Value = 0
            Application.DoEvents()

            Dim xmlTitleDocument As XmlDocument = objThreadArguments.xmlDocument

            If xmlTitleDocument IsNot Nothing Then

                Dim xmlMovieDetails As XmlNode = xmlTitleDocument.SelectSingleNode("Title")
                If xmlMovieDetails IsNot Nothing Then

                    Dim strLocalTitle As String, strOriginalTitle As String, strTagLine As String
                    Dim strDescription As String, intYear As Integer, intLength As Integer
                    Dim intRating As Integer, strMPAARating As String, strMPAADescription As String
                    Dim strDVDReleaseDate As String, strGenre As String
                    Dim strTrailerUrl As String = ""

                    strLocalTitle = xmlMovieDetails.SelectSingleNode("Title").InnerText
                    strOriginalTitle = xmlMovieDetails.SelectSingleNode("OriginalTitle").InnerText
                    strTagLine = xmlMovieDetails.SelectSingleNode("TagLine").InnerText
                    strDescription = xmlMovieDetails.SelectSingleNode("Description").InnerText

                    ' 1900 marks "year unknown": a missing or non-numeric ProductionYear leaves it
                    ' in place, and the form then shows an empty year box.
                    intYear = 1900
                    Try
                        intYear = CType(xmlMovieDetails.SelectSingleNode("ProductionYear").InnerText, Integer)
                    Catch e As Exception

                    End Try

                    intLength = 0
                    Try
                        ' The text is converted implicitly to Integer; a missing node or
                        ' non-numeric text throws, is caught, and leaves 0.
                        intLength = xmlMovieDetails.SelectSingleNode("RunningTime").InnerText
                    Catch e As Exception

                    End Try

                    intRating = 0
                    Try
                        intRating = xmlMovieDetails.SelectSingleNode("Rating").InnerText
                    Catch e As Exception

                    End Try

                    ' Titles without an MPAARating node show Unrated with an empty cause.
                    strMPAARating = "Unrated"
                    strMPAADescription = ""
                    Dim xmlMPAARating As XmlNode = xmlMovieDetails.SelectSingleNode("MPAARating")
                    If xmlMPAARating IsNot Nothing Then
                        strMPAARating = xmlMPAARating.SelectSingleNode("Value").InnerText
                        strMPAADescription = xmlMPAARating.SelectSingleNode("Description").InnerText
                    End If

                    Dim nodeTrailers As XmlNodeList = xmlMovieDetails.SelectNodes("Trailers/Trailer")
                    For Each nodeTrailer As XmlNode In nodeTrailers
                        ' Only a trailer with this exact name is used, and if several share it the
                        ' last one in document order wins.
                        If nodeTrailer.SelectSingleNode("Name").InnerText = "Videodetective.com 56 kbps" Then
                            strTrailerUrl = nodeTrailer.SelectSingleNode("StreamUrl").InnerText
                        End If
                    Next

                    ' A title without a director must not keep the previous title's.
                    strDirectorName = ""
                    strDirectorIdentifier = ""
                    Dim xmlDirector As XmlNode = xmlMovieDetails.SelectSingleNode("Persons/Person[@Role = 'Director']")
                    If xmlDirector IsNot Nothing Then
                        strDirectorName = GetNodeAttribute(xmlDirector, "Name", "")
                        strDirectorIdentifier = GetNodeAttribute(xmlDirector, "Identifier", "")
                    End If

                    strDVDReleaseDate = xmlMovieDetails.SelectSingleNode("ReleaseDate").InnerText
                    If strDVDReleaseDate <> "" Then
                        ' The date is parsed with the current culture and re-formatted with its
                        ' short date pattern, e.g. 2004-05-01 becomes 5/1/2004 under en-US.
                        Dim datDVDReleaseDate As Date = CType(strDVDReleaseDate, Date)
                        strDVDReleaseDate = datDVDReleaseDate.ToString(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern).ToString
                    Else
                        strDVDReleaseDate = ""
                    End If

                    Dim strCoverUrl As String = ""
                    Dim intCoverWidth, intCoverHeight As Integer

                    Dim xmlCover As XmlNode = xmlMovieDetails.SelectSingleNode("Images/Image[@Type = 'FrontCover']")
                    If xmlCover IsNot Nothing Then
                        ' The cover is loaded from the file, re-encoded as JPEG into memory and
                        ' the file image disposed, so the picture box never holds the file open.
                        Dim imgCover As Image = Image.FromFile(xmlCover.SelectSingleNode("Location").InnerText)

                        Dim memCover As New System.IO.MemoryStream
                        imgCover.Save(memCover, System.Drawing.Imaging.ImageFormat.Jpeg)

                        imgCover.Dispose()

                        picCover.Image = Image.FromStream(memCover)

                    End If

                    Dim nodeGenres As XmlNodeList = xmlMovieDetails.SelectNodes("Genres/Genre")
                    ' Genres are joined with "|": A then B gives "A|" then "A|B|", and the
                    ' trailing bar is cut to leave "A|B"; with no genres the text stays "Other".
                    strGenre = "Other"
                    For Each nodeGenre As XmlNode In nodeGenres
                        Dim strCurrentGenre As String = nodeGenre.InnerText
                        If strGenre = "Other" Then
                            strGenre = ""
                        End If
                        strGenre = strGenre & strCurrentGenre & "|"
                    Next
                    If strGenre <> "Other" Then
                        strGenre = Strings.Left(strGenre, Len(strGenre) - 1)
                    End If

                    Dim nodeActors As XmlNodeList = xmlMovieDetails.SelectNodes("Persons/Person[@Role = 'Actor']")
                    For Each nodeActor As XmlNode In nodeActors
                        Dim strActorName, strActorRole, strActorIdentifier As String

                        strActorName = GetNodeAttribute(nodeActor, "Name", "")

                        strActorRole = ""
                        If nodeActor.SelectSingleNode("Character") IsNot Nothing Then
                            strActorRole = nodeActor.SelectSingleNode("Character").InnerText
                        End If

                        strActorIdentifier = GetNodeAttribute(nodeActor, "Identifier", "")

                        ' The four actor lists grow together, one entry per actor, so index i in
                        ' each describes the same person; the provider name is repeated for every
                        ' actor.
                        aryActorDataProviders.Add(strDataProviderName)
                        aryActorIdentifiers.Add(strActorIdentifier)
                        lstActors.Items.Add(strActorName)
                        aryActorCharacters.Add(strActorRole)
                    Next

                    txtLocalTitle.Text = StripeString(strLocalTitle)
                    txtOriginalTitle.Text = StripeString(strOriginalTitle)

                    ' The 1900 sentinel is turned into an empty box, so a real production year of
                    ' 1900 also appears blank.
                    If intYear = 1900 Then
                        txtProductionYear.Text = ""
                    Else
                        txtProductionYear.Text = CType(intYear, String)
                    End If

                    txtDVDRelease.Text = StripeString(strDVDReleaseDate)
                    txtGenre.Text = StripeString(strGenre)
                    txtRating.Text = CType(intRating, String)
                    txtTrailerUrl.Text = StripeString(strTrailerUrl)
                    txtRuntime.Text = CType(intLength, String)
                    txtDescription.Text = StripeMultilineString(strDescription)
                    txtTagLine.Text = StripeMultilineString(strTagLine)

                    txtDirector.Text = StripeString(strDirectorName)

                    ' ResetText clears any typed text before SetMPAARating picks an item from the
                    ' list.
                    cmbMPAARating.ResetText()
                    SetMPAARating(strMPAARating)
                    txtMPAARatingCause.Text = StripeString(strMPAADescription)

                End If

            End If

            ' The title is released with the provider even when no document or Title node came
            ' back.
            objDataProvider.ReleaseTitle(strDataProviderId)

        End If

    End Sub

    ''' <summary>
    ''' Used for every single-line field filled by LoadData.
    ''' </summary>
    Public Function StripeString(ByVal strInputString As String) As String

        ' Decodes HTML entities, removes CRLF pairs and trims, e.g. "Tom &amp; Jerry" CRLF becomes
        ' "Tom & Jerry". A lone CR or LF is kept.
        Return Trim(Replace(System.Web.HttpUtility.HtmlDecode(strInputString), vbCrLf, ""))

    End Function

    Public Function StripeMultilineString(ByVal strInputString As String) As String

        ' Decodes entities, removes every CR and LF, and only then turns <br> or <BR> into CRLF,
        ' so "a<br>" CRLF "b" becomes "a" CRLF "b"; other casings such as <Br> are left as they
        ' are.
        Return Trim(Replace(Replace(Replace(Replace(System.Web.HttpUtility.HtmlDecode(strInputString), vbCr, ""), vbLf, ""), "<br>", vbCrLf), "<BR>", vbCrLf))

    End Function

    ''' <summary>
    ''' Copies the text between tags and drops everything from each "&lt;" through the next "&gt;",
    ''' e.g. "a&lt;b&gt;c&lt;/b&gt;" gives "ac". Text with no "&lt;" is returned unchanged.
    ''' </summary>
    Public Function StripTags(ByVal HtmlDoc As String) As String

        Dim RetVal As String
        Dim BegTag As Integer

        BegTag = InStr(HtmlDoc, "<")

        If BegTag = 0 Then
            StripTags = HtmlDoc
            Exit Function
        Else
            Dim EndTag As Integer
            Do

                RetVal = RetVal & Strings.Left(HtmlDoc, BegTag - 1)
                EndTag = InStr(BegTag, HtmlDoc, ">")
                ' InStr returns 0 when there is no ">", which ends the loop and leaves out
                ' everything from that unmatched "<" onward.
                If EndTag Then
                    HtmlDoc = Mid(HtmlDoc, EndTag + 1)
                    BegTag = InStr(HtmlDoc, "<")
                    If BegTag = 0 Then
                        RetVal = RetVal & HtmlDoc
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop
            StripTags = RetVal
        End If

    End Function

    ''' <summary>
    ''' Returns the text between the first StartTag and the EndTag that follows it. Without
    ''' CheckCase both the search and the returned text are lowercased, e.g. "Title: Foo End" with
    ''' "title: " and " end" gives "foo".
    ''' </summary>
    Function Extract(ByVal TextIN As String, Optional ByVal StartTag As String = " ", Optional ByVal EndTag As String = " ", Optional ByVal CheckCase As Boolean = False) As String
        On Error GoTo L0
        Dim tmp As String
        tmp = ""
        Dim arrTemp
        If CheckCase = True Then
            arrTemp = Split(TextIN, StartTag)
        Else
            arrTemp = Split(LCase(TextIN), LCase(StartTag))
        End If
        If IsArray(arrTemp) Then
            ' Split always returns an array, so when StartTag is missing there is no element 1 and
            ' the error handler returns "".
            tmp = arrTemp(1)
            If CheckCase = True Then
                arrTemp = Split(tmp, EndTag)
            Else
                arrTemp = Split(LCase(tmp), LCase(EndTag))
            End If
            If IsArray(arrTemp) Then
                Extract = arrTemp(0)
            Else
                Extract = ""
            End If
        Else
            Extract = tmp
        End If
        Exit Function
L0:
        Extract = ""
    End Function

    ''' <summary>
    ''' Removes HTML tags and decodes a small fixed set of entities, keeping line breaks by turning
    ''' &lt;BR&gt; tags into CRLF first.
    ''' </summary>
    Function Vire_balise(ByVal str As String) As String

        Dim j, k, g, l

        ' This runs before tag removal so <BR> in any casing survives as a line break instead of
        ' being deleted with the other tags.
        str = Replace(str, "<BR>", vbCrLf, 1, -1, CompareMethod.Text)

        k = InStr(1, str, "<")

        ' Each pass removes the first tag and searches again from the start; an unmatched "<"
        ' stops the loop and is kept along with what follows it.
        Do While k <> 0


            l = InStr(k, str, ">")
            If l = 0 Then
                Exit Do
            End If

            g = Mid(str, 1, k - 1)

            j = Mid(str, l + 1, Len(str) - l)

            str = g & j


            k = InStr(1, str, "<")

        Loop
        ' Entities are decoded only after the tags are gone, so an encoded "&lt;" is never removed
        ' as a tag; &nbsp; is dropped outright rather than turned into a space.
        str = Replace(str, "&nbsp;", "", 1, -1, CompareMethod.Text)
        str = Replace(str, "&amp;", "&", 1, -1, CompareMethod.Text)
        str = Replace(str, "&eacute;", "é", 1, -1, CompareMethod.Text)
        str = Replace(str, "&agrave;", "à", 1, -1, CompareMethod.Text)
        str = Replace(str, "&egrave;", "è", 1, -1, CompareMethod.Text)
        str = Replace(str, "&ecirc;", "ê", 1, -1, CompareMethod.Text)
        str = Replace(str, "&quot;", Chr(34), 1, -1, CompareMethod.Text)

        Vire_balise = str

    End Function

End Class
