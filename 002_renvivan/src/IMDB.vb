' Implements the MyMovies.DataProvider contract by reading HTML pages from a Danish DVD site and
' several linked pages, and turning the text found between fixed markers into XML documents for
' the host. SearchTitle posts the search form and lists each hit's name and identifier.
' RetrieveTitle loads one film page and follows its external info link for running time, rating,
' cast, a trailer stream and a cover image; RetrievePerson builds a name, biography and headshot
' from a person page. Every fetch goes through the private helpers at the end, which retry and
' throw once their attempts run out. Saved images go into the folder set through TemporaryStorage,
' and their paths are kept per identifier until ReleaseTitle or ReleasePerson deletes them, while
' progress counters, status text and the completion flag are instance fields that each call
' overwrites.
Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Threading
Imports System.Web
Imports MyMovies
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Collections.Specialized

''' <summary>
''' Summary of IMDB.
''' </summary>
Public Class IMDB
  Implements MyMovies.DataProvider

  ''' <summary>
  ''' Set only by SearchTitle when its upload fails, and returned through LastError; no other method
  ''' writes it.
  ''' </summary>
  Dim strLastError As String = ""

  ' <FILM>
  Dim intTotalProcesses As Integer = 1
  ''' <summary>
  ''' Progress step reached by RetrieveTitle, read together with intTotalProcesses by
  ''' ProcessCompletePercentage; the total starts at 1 so the percentage reads 0 before any
  ''' retrieval instead of dividing by zero.
  ''' </summary>
  Dim intCurrentProcessNumber As Integer = 0
  ''' <summary>
  ''' Starts True; SearchTitle clears it when it begins, and SearchTitle, RetrieveTitle and
  ''' RetrievePerson set it back to True on each of their exit paths, failures included.
  ''' </summary>
  Dim bolProcessCompleted As Boolean = True
  ''' <summary>
  ''' Status text exposed through CurrentProcessDescription; RetrieveTitle rewrites it before each
  ''' download and on finish or failure, and it keeps its last value between calls.
  ''' </summary>
  Dim strCurrentProcessDescription As String = Nothing
  ' </FILM>

  ' <FILM>
  Dim strTemporaryStorage As String = Nothing
  ''' <summary>
  ''' Maps a title or person identifier to the ArrayList of image files saved for it; RetrieveTitle
  ''' and RetrievePerson fill it, and ReleaseTitle and ReleasePerson read the same table, delete the
  ''' files and drop the key.
  ''' </summary>
  Dim hshReleaseFileTitles As New Hashtable
  ' </FILM>

  ' <FILM>
  Dim aryGenres() As String = { _
        "Accessories", _
        "Action", _
        "Adult", _
        "Adventure", _
        "Animation", _
        "Anime", _
        "Classic", _
        "Comedy", _
        "Crime", _
        "Documentary", _
        "Drama", _
        "Family", _
        "Fantasy", _
        "Film-Noir", _
        "Foreign", _
        "Horror", _
        "Martial Arts", _
        "Music", _
        "Musical", _
        "Mystery", _
        "Romance", _
        "Science-Fiction", _
        "Short", _
        "Special Interest", _
        "Sports", _
        "Suspense/Thriller", _
        "Television", _
        "War", _
        "Western", _
        "Other"}
  ' </FILM>

#Region "DataProvider Implementation"

  ''' <summary>
  ''' Fixed name and description shown by the host; the capability flags below tell the host which
  ''' searches this provider answers.
  ''' </summary>
  Public ReadOnly Property ProviderName() As String Implements MyMovies.DataProvider.ProviderName
    Get
      Return "DVD-venner.dk"
    End Get
  End Property

  Public ReadOnly Property ProviderDescription() As String Implements MyMovies.DataProvider.ProviderDescription
    Get
      Return "DVD-venner.dk Data Provider v1.01"
    End Get
  End Property

  Public ReadOnly Property RequiresLogin() As Boolean Implements MyMovies.DataProvider.RequiresLogin
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property SupportsTitleSearch() As Boolean Implements MyMovies.DataProvider.SupportsTitleSearch
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' False matches SearchDiscID, which returns Nothing without any request; SupportsUINSearch and
  ''' SearchUIN pair the same way.
  ''' </summary>
  Public ReadOnly Property SupportsDiscIDSearch() As Boolean Implements MyMovies.DataProvider.SupportsDiscIDSearch
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property SupportsUINSearch() As Boolean Implements MyMovies.DataProvider.SupportsUINSearch
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Posts the search text as a form to the site's search page and turns the result list into a
  ''' Titles element holding one Title per hit, with the hit's display name and the dvd_id value
  ''' that RetrieveTitle later takes as its identifier. Returns Nothing with LastError set when the
  ''' upload still fails after its retries.
  ''' </summary>
  Public Function SearchTitle(ByVal strTitle As String, Optional ByVal strUsername As String = Nothing, Optional ByVal strPassword As String = Nothing) As System.Xml.XmlDocument Implements MyMovies.DataProvider.SearchTitle
    bolProcessCompleted = False

    Dim xmlResultDocument As New XmlDocument

    ' Create TITLES node.
    Dim nodTitles As XmlNode
    nodTitles = xmlResultDocument.CreateElement("Titles")

    Dim strHtmlCode As String = ""
    ' The form carries two fields: the search text, and a second field fixed to "film".
    Dim nvcUploadValues As New NameValueCollection
    Try
      nvcUploadValues.Add("search", strTitle)
      nvcUploadValues.Add("filmusik", "film")

      ' UploadWebDataString retries up to five times with a one-second pause before throwing, so
      ' reaching the Catch means all six attempts failed.
      strHtmlCode = UploadWebDataString("http://www.dvd-venner.dk/filminfo/find_dvd.asp", nvcUploadValues)

    Catch ex As Exception
      ' Error occurred
      strLastError = "SearchTitle Exception: " & ex.Message
      bolProcessCompleted = True
      Return Nothing
    End Try

    ' An empty reply goes straight to the final append, so the caller gets a document whose Titles
    ' element has no children.
    If strHtmlCode <> "" Then

      ' Define variables
      Dim intTitleCounter As Integer
      Dim intStartPosition As Integer
      Dim intEndPosition As Integer

      ' Strip special characters.
      strHtmlCode = Replace(strHtmlCode, vbTab, "")
      ' Removing tabs and line breaks lets every substring search below treat the page as one
      ' line, so a value split across lines is still read whole.
      strHtmlCode = Replace(strHtmlCode, vbLf, "")
      strHtmlCode = Replace(strHtmlCode, vbCr, "")

      ' Extract all found movies.
      intTitleCounter = InStr(strHtmlCode, "Tabeloverskrift1")

      ' A page without the results table has no hits.
      Do While intTitleCounter > 0 AndAlso InStr(intTitleCounter, strHtmlCode, "film_fakta.asp?dvd_id=") > 0

        ' Get the unique identifier
        intStartPosition = InStr(intTitleCounter, strHtmlCode, "film_fakta.asp?dvd_id=") + 22
        ' The identifier runs from just after the 22-character "film_fakta.asp?dvd_id=" marker to
        ' the next double quote, which closes the href attribute.
        intEndPosition = InStr(intStartPosition, strHtmlCode, """")

        Dim strUniqueID As String = Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition)

        ' Get the movie title
        intStartPosition = InStr(intStartPosition, strHtmlCode, ">")
        intEndPosition = InStr(intStartPosition, strHtmlCode, "<")

        ' The title is the text between the next ">" and the following "<"; for
        ' film_fakta.asp?dvd_id=42">Some Film</a> the id is "42" and the name "Some Film".
        Dim strMovieTitle As String = Mid(strHtmlCode, intStartPosition + 1, intEndPosition - intStartPosition - 1)

        ' Moving the counter one past the start of the current link makes the next InStr in the
        ' loop condition find the following link; the loop ends when no further link exists after
        ' the results-table marker.
        intTitleCounter = InStr(intTitleCounter, strHtmlCode, "film_fakta.asp?dvd_id=") + 1

        ' Create TITLE node.
        Dim nodTitle As XmlNode
        nodTitle = xmlResultDocument.CreateElement("Title")

        ' Set TITLE attributes.
        SetNodeAttribute(nodTitle, "name", strMovieTitle)
        ' This identifier attribute is the value RetrieveTitle expects back as its argument.
        SetNodeAttribute(nodTitle, "identifier", strUniqueID)

        ' Append TITLE node to TITLES node.
        nodTitles.AppendChild(nodTitle)
      Loop

    End If

    ' Append TITLES node.
    xmlResultDocument.AppendChild(nodTitles)

    ' Return XML document with search result.
    bolProcessCompleted = True
    Return xmlResultDocument
  End Function

  Public Function SearchDiscID(ByVal intId As Integer, Optional ByVal strUsername As String = Nothing, Optional ByVal strPassword As String = Nothing) As System.Xml.XmlDocument Implements MyMovies.DataProvider.SearchDiscID
    Return Nothing
  End Function

  Public Function SearchUIN(ByVal intUin As Integer, Optional ByVal strUsername As String = Nothing, Optional ByVal strPassword As String = Nothing) As System.Xml.XmlDocument Implements MyMovies.DataProvider.SearchUIN
    Return Nothing
  End Function

  ''' <summary>
  ''' The host can also set this flag; among the methods here only SearchTitle clears it itself.
  ''' </summary>
  Public Property ProcessCompleted() As Boolean Implements MyMovies.DataProvider.ProcessCompleted
    Get
      Return bolProcessCompleted
    End Get
    Set(ByVal Value As Boolean)
      bolProcessCompleted = Value
    End Set
  End Property

  Public ReadOnly Property ProcessCompletePercentage() As Integer Implements MyMovies.DataProvider.ProcessCompletePercentage
    Get
      ' VB's / divides as Double and the Integer result rounds half to even, so step 3 of 8 gives
      ' 37.5 and reports 38; RetrieveTitle sets the step to the total at the end, which reads 100.
      Return (intCurrentProcessNumber / intTotalProcesses) * 100
    End Get
  End Property

  ''' <summary>
  ''' Reflects whatever RetrieveTitle last wrote, including its failure and finish messages;
  ''' RetrievePerson leaves it unchanged.
  ''' </summary>
  Public ReadOnly Property CurrentProcessDescription() As String Implements MyMovies.DataProvider.CurrentProcessDescription
    Get
      Return strCurrentProcessDescription
    End Get
  End Property

  ''' <summary>
  ''' Builds one Title element from the film page for the given id, appending children in a fixed
  ''' order: titles, description, year, release date, genre and rating come from the first page;
  ''' running time, MPAA rating, persons, trailers and images come from the external page linked
  ''' under "Mere info:", or take fixed defaults when no such link exists. Downloaded covers are
  ''' recorded for ReleaseTitle. Returns Nothing when the first page cannot be fetched or is empty,
  ''' or when any step inside the main Try throws.
  ''' </summary>
  Public Function RetrieveTitle(ByVal strIdentifier As String, Optional ByVal strUsername As String = Nothing, Optional ByVal strPassword As String = Nothing) As System.Xml.XmlDocument Implements MyMovies.DataProvider.RetrieveTitle
    Dim aryReleaseFiles As New ArrayList
    ' <TITLE>
    '1.	Title
    '2.	SortTitle
    '3.	OriginalTitle
    '4.	TagLine
    '5.	Description
    '6.	ProductionYear
    '7.	Certification
    '8.	ReleaseDate
    '9.	Genres
    '10.	AudioLanguages
    '11.	SubtitleLanguages
    '12.	RunningTime
    '13.	Rating
    '14.	PersonalRating
    '15.	RatingBase
    '16.	MPAARating
    '17.	SpokenLanguages
    '18.	Persons
    '19.	Trailers
    '20.	Reviews
    '21.	Filters
    ' </TITLE>

    Dim xmlResultDocument As New XmlDocument

    ' Create TITLE node.
    Dim nodTitle As XmlNode
    nodTitle = xmlResultDocument.CreateElement("Title")

    Dim strHtmlCode As String = ""

    ' Set the intended total number of processes.
    intTotalProcesses = 8
    ' The total of 8 is what ProcessCompletePercentage divides by; the steps below reach at most 6
    ' before the final assignment jumps to 8.
    intCurrentProcessNumber = 0

    Try
      ' DOWNLOAD FIRST PAGE
      strCurrentProcessDescription = "Downloader film side."
      ' The identifier is appended to the query string as given, without any URL encoding.
      strHtmlCode = DownloadWebDataString("http://www.dvd-venner.dk/filminfo/film_fakta.asp?dvd_id=" & strIdentifier)
    Catch ex As Exception
      strCurrentProcessDescription = "Download fejlede."
      bolProcessCompleted = True
      Return Nothing
    End Try

    ' Step 1 of 8 once the first page is in hand.
    intCurrentProcessNumber = 1

    ' An empty page skips the whole extraction and ends in the Else branch near the bottom, which
    ' returns Nothing.
    If strHtmlCode <> "" Then

      ' Strip special characters.
      strHtmlCode = Replace(strHtmlCode, vbTab, "")
      strHtmlCode = Replace(strHtmlCode, vbLf, "")
      strHtmlCode = Replace(strHtmlCode, vbCr, "")

      Try

        Dim strContents As String

        Dim intStartPosition As Integer
        Dim intEndPosition As Integer

        Dim nodTagLine As XmlNode
        Dim nodDescription As XmlNode
        Dim nodTitle1 As XmlNode
        Dim nodOriginalTitle As XmlNode
        Dim nodSortTitle As XmlNode
        Dim nodProductionYear As XmlNode
        Dim nodReleaseDate As XmlNode
        Dim nodGenres As XmlNode
        Dim nodGenre As XmlNode
        Dim nodRunningTime As XmlNode
        Dim nodRating As XmlNode
        Dim nodPersonalRating As XmlNode
        Dim nodRatingBase As XmlNode
        Dim nodMPAARating As XmlNode
        Dim nodMPAARatingValue As XmlNode
        Dim nodMPAARatingDescription As XmlNode
        Dim nodPersons As XmlNode
        Dim nodTrailers As XmlNode
        Dim nodTrailer As XmlNode
        Dim nodTrailerStreamUrl As XmlNode
        Dim nodImages As XmlNode

        '1.	Title **
        strContents = ""
        ' Adding 3 skips "<b>"; the title is the bold text after "Dansk titel:". A page without
        ' the label leaves the position at 0, as with the other labels below.
        intStartPosition = InStr(strHtmlCode, "Dansk titel:")
        If intStartPosition > 0 Then intStartPosition = InStr(intStartPosition, strHtmlCode, "<b>") + 3
        If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode, "</b>") Else intEndPosition = 0
        ' Trim removes spaces around the bold text; when the label is missing the title, and so
        ' the sort title, stays empty.
        If intStartPosition > 0 Then strContents = Trim(Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition))

        nodTitle1 = xmlResultDocument.CreateElement("Title")
        nodTitle1.InnerText = strContents
        nodTitle.AppendChild(nodTitle1)

        '2.	SortTitle
        nodSortTitle = xmlResultDocument.CreateElement("SortTitle")
        ' SortTitle reuses the display title unchanged.
        nodSortTitle.InnerText = strContents
        nodTitle.AppendChild(nodSortTitle)

        '3.	OriginalTitle
        Dim strOriginalTitle As String = strContents
        ' OriginalTitle starts as the display title and is replaced only when the page has the
        ' "Engelsk titel:" label.
        intStartPosition = InStr(strHtmlCode, "Engelsk titel:")
        ' Adding 14 skips the opening paragraph tag found after the label, counted from the start
        ' of "<p class="; the value then runs to the end of its table cell.
        If intStartPosition > 0 Then intStartPosition = InStr(intStartPosition, strHtmlCode, "<p class=") + 14
        If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode, "</td>") Else intEndPosition = 0
        If intStartPosition > 0 Then strOriginalTitle = Trim(Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition))

        nodOriginalTitle = xmlResultDocument.CreateElement("OriginalTitle")
        nodOriginalTitle.InnerText = strOriginalTitle
        nodTitle.AppendChild(nodOriginalTitle)

        '4.	TagLine
        Dim strTagLine As String = ""

        ' No tagline is read from the page; the element is always present and empty.
        nodTagLine = xmlResultDocument.CreateElement("TagLine")
        nodTagLine.InnerText = strTagLine
        nodTitle.AppendChild(nodTagLine)

        '5.	Description **
        Dim strDescription As String = ""
        ' This search starts from the position left by the original-title lookup, so it must stay
        ' after that step, or from the start without it. Adding 7 moves past the six-character
        ' "</div>" and one more character.
        intStartPosition = InStr(InStr(Math.Max(intStartPosition, 1), strHtmlCode, "<div align=""right"">"), strHtmlCode, "</div>") + 7
        If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode, "</td>") Else intEndPosition = 0
        If intStartPosition > 0 Then
          strDescription = Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition)
          ' Inside the description block a paragraph tag narrows the text again, using the same
          ' 14-character skip as the original title, and still reads up to the cell end.
          intStartPosition = InStr(intStartPosition, strHtmlCode, "<p class=") + 14
          If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode, "</td>") Else intEndPosition = 0
          If intStartPosition > 0 Then strDescription = Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition)
          ' When the cell's text ends with the closing paragraph tag, the last four characters are
          ' cut so only the text remains.
          If Right(strDescription, 4) = "</p>" Then
            strDescription = Left(strDescription, Len(strDescription) - 4)
          End If
        End If

        nodDescription = xmlResultDocument.CreateElement("Description")
        nodDescription.InnerText = strDescription
        nodTitle.AppendChild(nodDescription)

        '6.	ProductionYear **
        intStartPosition = InStr(strHtmlCode, "Dansk titel:")
        If intStartPosition > 0 Then intStartPosition = InStr(intStartPosition, strHtmlCode, "(") + 1
        If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode, ")") Else intEndPosition = 0

        ' 1900 is the fallback year when no parentheses follow the Danish title label, when the
        ' text inside is not exactly four characters, or when it does not convert; "(TBA)" gives
        ' three characters and so 1900.
        Dim intProductionYear As Integer = 1900
        If intStartPosition > 0 Then
          Dim strProductionYear As String = Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition)
          If Len(strProductionYear) = 4 Then
            Try
              intProductionYear = CType(strProductionYear, Integer)
            Catch ex As Exception
              intProductionYear = 1900
            End Try
          End If
        End If

        nodProductionYear = xmlResultDocument.CreateElement("ProductionYear")
        nodProductionYear.InnerText = intProductionYear.ToString
        nodTitle.AppendChild(nodProductionYear)

        '8.	ReleaseDate
        Dim dtmReleaseTemp As DateTime
        Dim strReleaseDate As String = ""
        ' The release date is the text of the table cell that follows the "DVD release:" label.
        intStartPosition = InStr(strHtmlCode, "DVD release:")
        If intStartPosition > 0 Then intStartPosition = InStr(intStartPosition, strHtmlCode, "<td")
        If intStartPosition > 0 Then
          Try
            ' The +1 skips the ">" that closes the cell's opening tag, whatever attributes it
            ' carries.
            intStartPosition = InStr(intStartPosition, strHtmlCode, ">") + 1
            If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode, "</td>") Else intEndPosition = 0
            If intStartPosition > 0 Then
              strReleaseDate = Trim(Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition))
              Dim culDateProvider As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("da-DK")
              ' Parsing with the da-DK date format reads the day before the month, and the result
              ' is written back in the current culture's short date pattern, so the XML carries a
              ' locally formatted date; text that does not parse leaves the element empty.
              dtmReleaseTemp = DateTime.Parse(strReleaseDate, culDateProvider.DateTimeFormat)
              strReleaseDate = dtmReleaseTemp.ToString(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
            End If
          Catch ex As Exception
            strReleaseDate = ""
          End Try
        End If

        nodReleaseDate = xmlResultDocument.CreateElement("ReleaseDate")
        nodReleaseDate.InnerText = strReleaseDate
        nodTitle.AppendChild(nodReleaseDate)

        '9.	Genres **
        nodGenres = xmlResultDocument.CreateElement("Genres")
        intStartPosition = InStr(strHtmlCode, "Genre:")
        ' Adding 16 goes two characters past the 14-character paragraph tag, and the genre text
        ' runs to the next "<font" tag.
        If intStartPosition > 0 Then intStartPosition = InStr(intStartPosition, strHtmlCode, "<p class=""8p"">") + 16
        If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode, "<font") Else intEndPosition = 0

        ' "Other" stays as the genre only when the page has no "Genre:" label.
        Dim strGenre As String = "Other"
        If intStartPosition > 0 Then
          strGenre = Trim(Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition))

          ' Danish genre names are mapped to names in aryGenres; both "Musik" and "Musik-dok"
          ' become Music, and both "Dokumentar" and "Undervisning" become Documentary; a label
          ' with no case here passes through unchanged.
          Select Case strGenre
            Case "Action"
              strGenre = "Action"
            Case "Dokumentar"
              strGenre = "Documentary"
            Case "Drama"
              strGenre = "Drama"
            Case "Eventyr"
              strGenre = "Adventure"
            Case "Familie"
              strGenre = "Family"
            Case "Gyser"
              strGenre = "Horror"
            Case "Komedie"
              strGenre = "Comedy"
            Case "Kærlighed"
              strGenre = "Romance"
            Case "Musik"
              strGenre = "Music"
            Case "Musik-dok"
              strGenre = "Music"
            Case "Musical"
              strGenre = "Musical"
            Case "Sci-Fi"
              strGenre = "Science-Fiction"
            Case "Sport"
              strGenre = "Sports"
            Case "Stand-Up"
              strGenre = "Special Interest"
            Case "Tegnefilm"
              strGenre = "Animation"
            Case "Thriller"
              strGenre = "Suspense/Thriller"
            Case "TV-serie"
              strGenre = "Television"
            Case "Undervisning"
              strGenre = "Documentary"
          End Select
        End If

        ' aryGenres is the closed set of genre names this provider emits; a label that matches
        ' none of them, such as an unmapped Danish name, is dropped and leaves the Genres element
        ' empty. At most one Genre is ever added.
        Dim aryConstantGenres As New ArrayList(aryGenres)

        If aryConstantGenres.Contains(strGenre) Then
          nodGenre = xmlResultDocument.CreateElement("Genre")
          nodGenre.InnerText = strGenre
          nodGenres.AppendChild(nodGenre)
        End If

        nodTitle.AppendChild(nodGenres)

        '12.	Rating **
        Dim strStarRating As String
        ' A page showing the "(0 medlemmers karakter" text gets a rating of 0; otherwise the
        ' rating is the image name between "stars/" and ".gif" in the first star picture after
        ' "Anmeldelser:".
        If InStr(strHtmlCode, "(0 medlemmers karakter") <= 0 Then
          intStartPosition = InStr(InStr(strHtmlCode, "Anmeldelser:"), strHtmlCode, "stars/") + 6
          intEndPosition = InStr(intStartPosition, strHtmlCode, ".gif")
          strStarRating = Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition)
        Else
          strStarRating = "0"
        End If

        Dim intStarRating As Integer
        Try
          ' The star value is doubled onto a 0 to 10 scale: "stars/3.5.gif" gives 3.5, then 7.
          ' Text that does not convert to Double yields 0.
          intStarRating = (CType(strStarRating, Double)) * 2
        Catch ex As Exception
          intStarRating = 0
        End Try

        ' Clamping keeps the rating inside 0 to 10 whatever number the image name held.
        If intStarRating < 0 Then
          intStarRating = 0
        ElseIf intStarRating > 10 Then
          intStarRating = 10
        End If

        nodRating = xmlResultDocument.CreateElement("Rating")
        nodRating.InnerText = intStarRating.ToString
        nodTitle.AppendChild(nodRating)

        '13.	PersonalRating
        nodPersonalRating = xmlResultDocument.CreateElement("PersonalRating")
        ' No personal rating or rating base is read from the page; both are written as "0".
        nodPersonalRating.InnerText = "0"
        nodTitle.AppendChild(nodPersonalRating)

        '14.	RatingBase
        nodRatingBase = xmlResultDocument.CreateElement("RatingBase")
        nodRatingBase.InnerText = "0"
        nodTitle.AppendChild(nodRatingBase)

        '15.	MPAARating
        intStartPosition = InStr(strHtmlCode, "Mere info:")
        ' The external link is searched only inside the table cell after "Mere info:".
        If intStartPosition > 0 Then intStartPosition = InStr(intStartPosition, strHtmlCode, "<td")
        If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode, "</td>") Else intEndPosition = 0
        Dim strMoreInfoLink As String = ""
        If intStartPosition > 0 Then
          strMoreInfoLink = Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition)
          If InStr(strMoreInfoLink, "http://") > 0 Then
            intStartPosition = InStr(strMoreInfoLink, "<a href") + 9
            intEndPosition = InStr(intStartPosition, strMoreInfoLink, """")
            strMoreInfoLink = Mid(strMoreInfoLink, intStartPosition, intEndPosition - intStartPosition)
          Else
            strMoreInfoLink = ""
          End If
        Else
          strMoreInfoLink = ""
        End If

        ' Both branches append RunningTime, MPAARating, Persons, Trailers and Images in that same
        ' order, so the element order of a full result does not depend on whether the external
        ' link exists.
        If strMoreInfoLink <> "" Then

          Dim strHtmlCode2 As String = ""

          Try
            ' DOWNLOAD SECOND PAGE
            strCurrentProcessDescription = "Downloader film side 2."
            ' A failed download is swallowed and leaves the text empty; the check below then
            ' leaves the Try.
            strHtmlCode2 = DownloadWebDataString(strMoreInfoLink)
          Catch ex As Exception

          End Try

          intCurrentProcessNumber = 2

          ' Exit Try leaves the outer Try block, so the method goes on to append the Title and
          ' return a document without any of the elements this branch would add from RunningTime
          ' on.
          If strHtmlCode2 = "" Then Exit Try

          ' Create variables
          Dim intTemp As Integer

          ' Running Time.
          Dim intRunningTime As Integer = 0
          If InStr(strHtmlCode2, "Runtime:") > 0 Then
            intStartPosition = InStr(strHtmlCode2, "Runtime:") + 13
            ' The digits are found by walking backwards from the "min" that follows the label, so
            ' the offset added to the label position does not decide the value.
            If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode2, "min") - 1 Else intEndPosition = 0

            If intStartPosition > 0 Then
              Dim strRunningTime As String = Mid(strHtmlCode2, intStartPosition, intEndPosition - intStartPosition)
              Dim strTempRunningTime As String = ""
              Dim bolEndLoop As Boolean = False
              Dim intCounter As Integer = 1

              ' The loop collects digits right to left, starting two characters before "min": for
              ' "Runtime: 120 min" it reads 0, 2, 1, then stops at the space and builds "120". It
              ' gives up after 99 characters.
              Do While (Not bolEndLoop) And (intCounter < 100)
                If IsNumeric(Mid(strHtmlCode2, intEndPosition - intCounter, 1)) Then
                  strTempRunningTime = Mid(strHtmlCode2, intEndPosition - intCounter, 1) & strTempRunningTime
                Else
                  bolEndLoop = True
                End If
                intCounter += 1
              Loop

              ' No digits before "min" leaves the running time at 0.
              If IsNumeric(strTempRunningTime) Then
                intRunningTime = CType(strTempRunningTime, Integer)
              End If

              If intRunningTime < 0 Then
                intRunningTime = 0
              End If
            End If
          End If

          nodRunningTime = xmlResultDocument.CreateElement("RunningTime")
          nodRunningTime.InnerText = intRunningTime.ToString
          nodTitle.AppendChild(nodRunningTime)

          ' MPAA Rating.
          Dim strMPAARating As String = "Unrated"
          Dim strMPAARatingDescription As String = ""
          ' An MPAA rating is read only when the page has a "/mpaa" marker followed somewhere by
          ' "Rated "; otherwise the value stays "Unrated".
          If InStr(strHtmlCode2, "/mpaa") > 0 Then
            If InStr(InStr(strHtmlCode2, "/mpaa"), strHtmlCode2, "Rated ") > 0 Then

              ' The text after the next bold end tag, up to "<br>", holds the rating sentence; +5
              ' skips "</b>" and one more character.
              intStartPosition = InStr(InStr(strHtmlCode2, "/mpaa"), strHtmlCode2, "</b>") + 5
              If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode2, "<br>") Else intEndPosition = 0
              If intStartPosition > 0 Then
                strMPAARatingDescription = Mid(strHtmlCode2, intStartPosition, intEndPosition - intStartPosition)
                If strMPAARatingDescription <> "" Then
                  ' The rating code is the word after "Rated": "Rated PG-13 for violence" gives
                  ' "PG-13".
                  intStartPosition = InStr(strMPAARatingDescription, "Rated") + 6
                  If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strMPAARatingDescription, " ") Else intEndPosition = 0
                  If intStartPosition > 0 Then
                    strMPAARating = Mid(strMPAARatingDescription, intStartPosition, intEndPosition - intStartPosition)
                  End If
                End If

                ' A code outside G, PG, PG-13, R and NC-17 falls back to the certificate link on
                ' the same page, where +22 skips "List?certificates=USA" and one separator
                ' character, and the code runs to the next "&".
                If strMPAARating <> "G" And strMPAARating <> "PG" And strMPAARating <> "PG-13" And strMPAARating <> "R" And strMPAARating <> "NC-17" Then
                  If InStr(strHtmlCode2, "List?certificates=USA") > 0 Then
                    intStartPosition = InStr(strHtmlCode2, "List?certificates=USA") + 22
                    intEndPosition = InStr(intStartPosition, strHtmlCode2, "&")
                    strMPAARating = Mid(strHtmlCode2, intStartPosition, intEndPosition - intStartPosition)
                  End If
                End If

                ' Anything still outside the five codes is stored as "Unrated".
                If strMPAARating <> "G" And strMPAARating <> "PG" And strMPAARating <> "PG-13" And strMPAARating <> "R" And strMPAARating <> "NC-17" Then
                  strMPAARating = "Unrated"
                End If

                ' The description text is cleared once the code is chosen, so the Description
                ' element holds an empty string.
                strMPAARatingDescription = ""
              End If
            End If

          End If

          nodMPAARating = xmlResultDocument.CreateElement("MPAARating")
          nodMPAARatingValue = xmlResultDocument.CreateElement("Value")
          nodMPAARatingValue.InnerText = strMPAARating
          nodMPAARating.AppendChild(nodMPAARatingValue)
          nodMPAARatingDescription = xmlResultDocument.CreateElement("Description")
          nodMPAARatingDescription.InnerText = strMPAARatingDescription
          nodMPAARating.AppendChild(nodMPAARatingDescription)
          nodTitle.AppendChild(nodMPAARating)

          ' Get DIRECTOR.
          nodPersons = xmlResultDocument.CreateElement("Persons")
          ' Only the first director after "Directed by" is recorded, with the Role attribute
          ' "Director".
          If InStr(strHtmlCode2, "Directed by") > 0 Then
            Dim strPersonName As String = ""
            Dim strPersonIdentifier As String = ""

            ' Get person name.
            intStartPosition = InStr(InStr(InStr(strHtmlCode2, "Directed by"), strHtmlCode2, "<a href=""/name") + 1, strHtmlCode2, ">") + 1
            ' The name is the text of the first link to a name path after the label, between its
            ' closing ">" and the next "<".
            If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode2, "<") Else intEndPosition = 0
            If intStartPosition > 0 Then
              strPersonName = Mid(strHtmlCode2, intStartPosition, intEndPosition - intStartPosition)

              ' Get person unique identifier.
              intStartPosition = InStr(InStr(strHtmlCode2, "Directed by"), strHtmlCode2, "<a href=") + 9
              ' The identifier comes from the first link after the label: +9 skips <a href=", and
              ' ending two characters before ">" drops the trailing slash and quote, so <a
              ' href="/name/abc/"> gives "/name/abc".
              If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode2, ">") - 2 Else intEndPosition = 0
              If intStartPosition > 0 Then
                strPersonIdentifier = Mid(strHtmlCode2, intStartPosition, intEndPosition - intStartPosition)
                ' InStrRev finds the last "/" and Right keeps what follows it, turning "/name/abc"
                ' into "abc"; an href with no slash is kept whole.
                strPersonIdentifier = Right(strPersonIdentifier, Len(strPersonIdentifier) - InStrRev(strPersonIdentifier, "/"))

                ' Create element if person unique identifier has been found.
                If strPersonIdentifier <> "" Then
                  ' Create PERSON node.
                  Dim nodPerson As XmlNode
                  nodPerson = xmlResultDocument.CreateElement("Person")
                  SetNodeAttribute(nodPerson, "Name", strPersonName)
                  SetNodeAttribute(nodPerson, "Identifier", strPersonIdentifier)
                  SetNodeAttribute(nodPerson, "Role", "Director")

                  ' Append element to person array.
                  nodPersons.AppendChild(nodPerson)
                End If
              End If
            End If
          End If

          ' Get ACTORS.
          Dim intCounter2 As Integer = 0
          Dim bolEndLoop2 As Boolean = False
          intTemp = 0
          Dim strPersonIdentifier2 As String
          Dim strPersonName2 As String
          ' The cast block starts at the first of three headings that exists, tried in this order;
          ' the search runs on a lowercased copy, whose positions match the original string. If
          ' none exists the loop below does not run.
          If InStr(LCase(strHtmlCode2), "cast overview") > 0 Then
            intTemp = InStr(LCase(strHtmlCode2), "cast overview")
          Else
            If InStr(LCase(strHtmlCode2), "credited cast") > 0 Then
              intTemp = InStr(LCase(strHtmlCode2), "credited cast")
            Else
              If InStr(LCase(strHtmlCode2), "cast:") > 0 Then
                intTemp = InStr(LCase(strHtmlCode2), "cast:")
              End If
            End If
          End If

          ' Each pass reads one cast link at or after intTemp and then moves intTemp forward; the
          ' loop stops at a link whose text is "(more)" or after 100 passes.
          Do While (Not bolEndLoop2) And (intCounter2 < 100) And (intTemp > 0)
            ' Get person name.
            intStartPosition = InStr(InStr(intTemp, strHtmlCode2, "<a href=") + 1, strHtmlCode2, ">") + 1
            ' The name is the text after the ">" that closes the next link, up to the next "<".
            If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode2, "<") Else intEndPosition = 0
            If intStartPosition > 0 Then
              strPersonName2 = Mid(strHtmlCode2, intStartPosition, intEndPosition - intStartPosition)
              ' StripeString decodes HTML entities, drops CRLF pairs and trims, so "&amp;" in a
              ' name becomes "&".
              strPersonName2 = StripeString(strPersonName2)

              ' Get person unique identifier.
              intStartPosition = InStr(intTemp, strHtmlCode2, "<a href=") + 9
              ' Same identifier rule as for the director: the href minus its trailing slash and
              ' quote, then cut after the last slash.
              If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode2, ">") - 2 Else intEndPosition = 0
              If intStartPosition > 0 Then
                If strPersonName2 <> "(more)" Then
                  strPersonIdentifier2 = Mid(strHtmlCode2, intStartPosition, intEndPosition - intStartPosition)
                  strPersonIdentifier2 = Right(strPersonIdentifier2, Len(strPersonIdentifier2) - InStrRev(strPersonIdentifier2, "/"))

                  ' Create element if person unique identifier has been found.
                  If strPersonIdentifier2 <> "" Then
                    ' Create PERSON node.
                    Dim nodPerson As XmlNode
                    nodPerson = xmlResultDocument.CreateElement("Person")
                    SetNodeAttribute(nodPerson, "Name", strPersonName2)
                    SetNodeAttribute(nodPerson, "Identifier", strPersonIdentifier2)
                    SetNodeAttribute(nodPerson, "Role", "Actor")


                    ' When a " .... " separator appears anywhere after the link, the character
                    ' name is read from the next <td valign="top"> cell after it, skipping those
                    ' 17 characters, up to its "</td>".
                    If InStr(intStartPosition, strHtmlCode2, " .... ") <> 0 Then
                      Dim nodCharacter As XmlNode

                      intStartPosition = InStr(InStr(intStartPosition, strHtmlCode2, " .... "), strHtmlCode2, "<td valign=""top"">") + 17
                      If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode2, "</td>") Else intEndPosition = 0
                      If intStartPosition > 0 Then
                        Dim strCharacterName As String = Mid(strHtmlCode2, intStartPosition, intEndPosition - intStartPosition)
                        nodCharacter = xmlResultDocument.CreateElement("Character")
                        nodCharacter.InnerText = strCharacterName
                        nodPerson.AppendChild(nodCharacter)
                      End If
                    End If


                    ' Append element to person array.
                    nodPersons.AppendChild(nodPerson)
                  End If
                Else
                  ' The "(more)" link ends the cast list.
                  bolEndLoop2 = True
                End If
              End If
            End If

            ' intEndPosition points at the last end marker read in this pass, the character cell's
            ' "</td>" or the identifier's end, so the next pass searches from there.
            intTemp = intEndPosition
            intCounter2 += 1
          Loop

          nodTitle.AppendChild(nodPersons)

          ' Get TRAILERS
          nodTrailers = xmlResultDocument.CreateElement("Trailers")

          Dim strHtmlCode3 As String = ""
          Try
            ' DOWNLOAD TRAILER PAGE
            strCurrentProcessDescription = "Downloader trailer side."
            ' The trailer page address is the external link with "trailers" appended; a failed
            ' fetch leaves the text empty and the Trailers element empty.
            strHtmlCode3 = DownloadWebDataString(strMoreInfoLink & "trailers")
          Catch ex As Exception

          End Try

          intCurrentProcessNumber = 3

          If strHtmlCode3 <> "" Then

            ' Lookup starting position.
            If InStr(strHtmlCode3, "http://videodetective.com/home.asp?PublishedID=") > 0 Then
              Dim strVideoURL As String
              Dim intVideoPublisherID As Integer
              ' The trailer is found through a link whose PublishedID query value is numeric.
              intStartPosition = InStr(strHtmlCode3, "http://videodetective.com/home.asp?PublishedID=")
              If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode3, """") Else intEndPosition = 0
              If intStartPosition > 0 Then
                strVideoURL = Mid(strHtmlCode3, intStartPosition, intEndPosition - intStartPosition)
                intStartPosition = InStr(strVideoURL, "=") + 1
                If intStartPosition > 0 Then
                  ' The id starts after the first "=" and ends either at the "&" position or at
                  ' the end of the link; with nothing after the number, "...PublishedID=12345"
                  ' gives 12345.
                  If InStr(intStartPosition, strVideoURL, "&") <> 0 Then
                    intEndPosition = InStr(intStartPosition, strVideoURL, "&") - 1
                  Else
                    intEndPosition = Len(strVideoURL) + 1
                  End If
                  ' A non-numeric id skips the trailer entirely.
                  If IsNumeric(Mid(strVideoURL, intStartPosition, intEndPosition - intStartPosition)) Then
                    intVideoPublisherID = CType(Mid(strVideoURL, intStartPosition, intEndPosition - intStartPosition), Integer)

                    ' The numeric id goes into the redirect page's query; that page's REF element
                    ' supplies the stream address read below.
                    Dim strRetrieveTrailerReferencePageURL As String = "http://www.videodetective.net/videoad/adredir.asp?publishedid=" & intVideoPublisherID
                    Dim strHtmlCode4 As String = ""

                    Try
                      ' DOWNLOAD TRAILER REFERENCE PAGE
                      strCurrentProcessDescription = "Downloader trailer reference."
                      strHtmlCode4 = DownloadWebDataString(strRetrieveTrailerReferencePageURL)
                    Catch ex As Exception

                    End Try

                    intCurrentProcessNumber = 4

                    If strHtmlCode4 <> "" Then
                      If InStr(strHtmlCode4, "<REF HREF=""http://") > 0 Then
                        intStartPosition = InStr(strHtmlCode4, "<REF HREF=""http://") + 11
                        If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode4, """") Else intEndPosition = 0
                        If intStartPosition > 0 Then
                          Dim strStreamURL As String = Mid(strHtmlCode4, intStartPosition, intEndPosition - intStartPosition)
                          If strStreamURL <> "" Then

                            ' Create TRAILER node.
                            nodTrailer = xmlResultDocument.CreateElement("Trailer")

                            ' Create NAME node.
                            nodTrailerStreamUrl = xmlResultDocument.CreateElement("Name")
                            ' The name is fixed text; only StreamUrl comes from the page, and at
                            ' most one trailer is added.
                            nodTrailerStreamUrl.InnerText = "Videodetective.com 56 kbps"
                            nodTrailer.AppendChild(nodTrailerStreamUrl)

                            ' Create STREAMURL node.
                            nodTrailerStreamUrl = xmlResultDocument.CreateElement("StreamUrl")
                            nodTrailerStreamUrl.InnerText = strStreamURL
                            nodTrailer.AppendChild(nodTrailerStreamUrl)

                            ' Append TRAILER node to TRAILERS node.
                            nodTrailers.AppendChild(nodTrailer)
                          End If
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            End If
          End If

          nodTitle.AppendChild(nodTrailers)

          ' GET IMAGES
          Dim strImdbCoverUrl As String
          nodImages = xmlResultDocument.CreateElement("Images")

          nodTitle.AppendChild(nodImages)

          ' Covers are looked up only when TemporaryStorage has been set to a non-empty path,
          ' since each image is saved as a file there.
          If strTemporaryStorage <> "" Then

            If InStr(strHtmlCode2, "DVD available at Amazon.com") > 0 Then
              intStartPosition = InStr(strHtmlCode2, "DVD available at Amazon.com")
              ' The cover link is the last "/r/" path that starts before the retail-offer text,
              ' searched backwards from it, and runs to its closing quote.
              If intStartPosition > 0 Then intStartPosition = InStrRev(strHtmlCode2, "/r/", intStartPosition)
              If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode2, """")
              strImdbCoverUrl = Mid(strHtmlCode2, intStartPosition, intEndPosition - intStartPosition)

              Dim strCoverHtmlCode As String = ""
              Try
                ' The redirect path is requested against a fixed host with automatic redirects
                ' off, so the Location header can be read instead of followed; that header names
                ' the page downloaded next.
                Dim req As HttpWebRequest = WebRequest.Create("http://www.imdb.com" & strImdbCoverUrl)
                req.AllowAutoRedirect = False
                Dim resp As WebResponse = req.GetResponse()
                Dim strLocation As String = resp.Headers("Location")
                resp.Close()
                strCurrentProcessDescription = "Downloader cover side."
                strCoverHtmlCode = DownloadWebDataString(strLocation)
              Catch ex As Exception
              End Try

              ' Step 5; the lookup loop below sets the same step again for each item id.
              intCurrentProcessNumber = 5

              ' A cover page with neither marker names no item, and the title gets no cover.
              If strCoverHtmlCode <> "" And (InStr(strCoverHtmlCode, "You clicked on this item...") <> 0 Or InStr(strCoverHtmlCode, "DVD Search Results:") <> 0) Then
                ' Get Amazon item id
                If InStr(strCoverHtmlCode, "You clicked on this item...") <> 0 Then
                  ' The item id follows the 25-character "/exec/obidos/tg/detail/-/" path and runs
                  ' to the next "/".
                  intStartPosition = InStr(strCoverHtmlCode, "/exec/obidos/tg/detail/-/") + 25
                  If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strCoverHtmlCode, "/")
                End If
                ' Get alternative Amazon item id
                If InStr(strCoverHtmlCode, "DVD Search Results:") <> 0 Then
                  ' The alternative id text starts 20 characters after the 19-character "DVD
                  ' Search Results:" marker and runs to the next "<"; when both markers exist this
                  ' one wins because it is read second.
                  intStartPosition = InStr(strCoverHtmlCode, "DVD Search Results:") + 20
                  If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strCoverHtmlCode, "<")
                End If

                ' The chosen id text is split on "|" below; for "A1 | B2" the ids tried are "A1"
                ' and "B2" after trimming.
                Dim strAmazonItemID As String = Mid(strCoverHtmlCode, intStartPosition, intEndPosition - intStartPosition)
                Dim aryAmazoneItemIDs() As String
                Dim strItemID As String

                ' Each id is tried in turn until one yields a saved cover.
                aryAmazoneItemIDs = strAmazonItemID.Split("|"c)

                For Each strItemID In aryAmazoneItemIDs
                  strAmazonItemID = Trim(strItemID)
                  Dim xmlResponseDocument As New XmlDocument
                  ' A Nothing resolver stops the loaded XML from fetching external DTDs or
                  ' entities.
                  xmlResponseDocument.XmlResolver = Nothing

                  Dim nodItem As XmlNode
                  Dim xmlResponseDocument2 As XmlDocument
                  Dim strImageUrl As String
                  Dim strUniqueFileName As String
                  Dim strTempImageFileFullName As String
                  Dim imgCover As System.Drawing.Image
                  Dim stmData As Stream

                  Try
                    strCurrentProcessDescription = "Downloading cover detail page."

                    xmlResponseDocument.Load("http://webservices.amazon.com/onca/xml?Service=AWSECommerceService&SubscriptionId=YOUR_SUBSCRIPTION_ID&Operation=ItemLookup&ItemId=" & strAmazonItemID & "&ResponseGroup=Large")
                  Catch ex As Exception

                  End Try

                  intCurrentProcessNumber = 5

                  ' Remove default namespace
                  SetNodeAttribute(xmlResponseDocument.DocumentElement, "xmlns", "")

                  ' Remove namespaces
                  xmlResponseDocument2 = New XmlDocument
                  xmlResponseDocument2.XmlResolver = Nothing
                  ' The root's xmlns is set to empty and the serialized text re-parsed so that the
                  ' XPath paths below, which carry no namespace prefix, can match the response's
                  ' elements.
                  xmlResponseDocument2.LoadXml(xmlResponseDocument.OuterXml)

                  nodItem = xmlResponseDocument2.SelectSingleNode("ItemLookupResponse/Items/Item")
                  If Not nodItem Is Nothing Then
                    strImageUrl = Nothing
                    ' The largest image offered is taken: large, then medium, then small; an item
                    ' with none adds no cover.
                    If Not nodItem.SelectSingleNode("LargeImage/URL") Is Nothing Then
                      strImageUrl = nodItem.SelectSingleNode("LargeImage/URL").InnerText
                    ElseIf Not nodItem.SelectSingleNode("MediumImage/URL") Is Nothing Then
                      strImageUrl = nodItem.SelectSingleNode("MediumImage/URL").InnerText
                    ElseIf Not nodItem.SelectSingleNode("SmallImage/URL") Is Nothing Then
                      strImageUrl = nodItem.SelectSingleNode("SmallImage/URL").InnerText
                    End If

                    If Not strImageUrl Is Nothing Then
                      Try
                        stmData = DownloadWebDataStream(strImageUrl)

                        intCurrentProcessNumber = 6

                        If Not stmData Is Nothing Then
                          ' The downloaded bytes are decoded as an image and saved again as JPEG
                          ' under a fresh GUID file name.
                          imgCover = System.Drawing.Image.FromStream(stmData)

                          strUniqueFileName = System.Guid.NewGuid().ToString()
                          ' The storage path is joined by plain concatenation, so it needs its own
                          ' trailing separator for the file to land inside that folder.
                          strTempImageFileFullName = strTemporaryStorage & strUniqueFileName & ".jpg"
                          imgCover.Save(strTempImageFileFullName, System.Drawing.Imaging.ImageFormat.Jpeg)
                          imgCover.Dispose()

                          ' Add the image to the image file array.
                          aryReleaseFiles.Add(strTempImageFileFullName)

                          ' Create IMAGE (FrontCover) node.
                          Dim nodFrontCover As XmlNode
                          nodFrontCover = xmlResultDocument.CreateElement("Image")
                          SetNodeAttribute(nodFrontCover, "Type", "FrontCover")

                          ' Create LOCATION node.
                          Dim nodLocationFrontCover As XmlNode
                          nodLocationFrontCover = xmlResultDocument.CreateElement("Location")
                          nodLocationFrontCover.InnerText = strTempImageFileFullName
                          nodFrontCover.AppendChild(nodLocationFrontCover)

                          ' Append IMAGE (FrontCover) node.
                          nodImages.AppendChild(nodFrontCover)

                          ' The first cover saved ends the loop over item ids.
                          Exit For
                        Else
                          ' A Nothing stream or any failure here only changes the status text, and
                          ' the next item id is tried.
                          strCurrentProcessDescription = "Download image failed: " & strImageUrl
                        End If

                      Catch ex As Exception
                        strCurrentProcessDescription = "Download image failed: " & ex.Message
                      End Try

                    End If
                  End If
                Next
              End If
            End If
          End If

        Else    ' strMoreInfoLink = ""

          ' Running Time.
          nodRunningTime = xmlResultDocument.CreateElement("RunningTime")
          ' Without the external link the same five elements are added with defaults: running time
          ' 0, "Unrated" with an empty description, and empty Persons, Trailers and Images.
          nodRunningTime.InnerText = "0"
          nodTitle.AppendChild(nodRunningTime)

          ' MPAA Rating.
          nodMPAARating = xmlResultDocument.CreateElement("MPAARating")
          nodMPAARatingValue = xmlResultDocument.CreateElement("Value")
          nodMPAARatingValue.InnerText = "Unrated"
          nodMPAARating.AppendChild(nodMPAARatingValue)
          nodMPAARatingDescription = xmlResultDocument.CreateElement("Description")
          nodMPAARatingDescription.InnerText = ""
          nodMPAARating.AppendChild(nodMPAARatingDescription)
          nodTitle.AppendChild(nodMPAARating)

          ' Create array of persons.
          nodPersons = xmlResultDocument.CreateElement("Persons")
          nodTitle.AppendChild(nodPersons)

          ' Get TRAILERS
          nodTrailers = xmlResultDocument.CreateElement("Trailers")

          nodTitle.AppendChild(nodTrailers)

          ' GET IMAGES
          nodImages = xmlResultDocument.CreateElement("Images")

          nodTitle.AppendChild(nodImages)
        End If

      Catch ex As Exception

        ' Any exception thrown while extracting lands here and discards the partly built document.
        strCurrentProcessDescription = "Download fejlede."
        bolProcessCompleted = True
        Return Nothing
      End Try

    Else

      ' Date process completed.
      strCurrentProcessDescription = "Download fejlede."
      bolProcessCompleted = True
      Return Nothing
    End If

    ' The step jumps to the total, so progress reads 100 once the document is complete; the image
    ' list is then stored under this id with the indexer, replacing any list stored by an earlier
    ' call for the same id.
    intCurrentProcessNumber = intTotalProcesses

    ' Append TITLE.
    xmlResultDocument.AppendChild(nodTitle)

    ' Add return document as temporary file.
    hshReleaseFileTitles(strIdentifier) = aryReleaseFiles

    ' Date process completed.
    strCurrentProcessDescription = "Download færdig."
    bolProcessCompleted = True
    Return xmlResultDocument
  End Function

  ''' <summary>
  ''' Deletes each recorded image file for the id that still exists and forgets the id; an unknown
  ''' id finds Nothing and the Remove has no effect.
  ''' </summary>
  Public Sub ReleaseTitle(ByVal strIdentifier As String) Implements MyMovies.DataProvider.ReleaseTitle
    ' Hashtable's Item returns Nothing for a key it lacks, which the Nothing check below relies
    ' on.
    Dim aryReleaseFiles As ArrayList = hshReleaseFileTitles.Item(strIdentifier)
    Dim strReleaseFile As String

    If Not aryReleaseFiles Is Nothing Then
      For Each strReleaseFile In aryReleaseFiles
        If File.Exists(strReleaseFile) Then File.Delete(strReleaseFile)
      Next
    End If

    hshReleaseFileTitles.Remove(strIdentifier)
  End Sub

  ''' <summary>
  ''' Builds a Person element for the given identifier: the name from the main page, a biography
  ''' from its "/bio" page, and a headshot saved under TemporaryStorage. Unlike RetrieveTitle it
  ''' leaves the progress counters and status text alone. Returns Nothing when the main page cannot
  ''' be fetched, is empty, or when extraction throws.
  ''' </summary>
  Public Function RetrievePerson(ByVal strIdentifier As String, Optional ByVal strUsername As String = Nothing, Optional ByVal strPassword As String = Nothing) As System.Xml.XmlDocument Implements MyMovies.DataProvider.RetrievePerson
    Dim aryReleaseFiles As New ArrayList

    Dim xmlResultDocument As New XmlDocument

    ' Create PERSON node.
    Dim nodPerson As XmlNode
    nodPerson = xmlResultDocument.CreateElement("Person")

    Dim strHtmlCode As String = ""

    Try
      ' The identifier, such as the Person Identifier attributes RetrieveTitle writes, is appended
      ' to the name path as given.
      strHtmlCode = DownloadWebDataString("http://www.imdb.com/name/" & strIdentifier)
    Catch ex As Exception
      bolProcessCompleted = True
      Return Nothing
    End Try

    If strHtmlCode <> "" Then

      Try
        Dim strContents As String
        Dim intStartPosition As Integer
        Dim intEndPosition As Integer
        Dim nodName As XmlNode
        Dim nodBiography As XmlNode
        Dim nodImages As XmlNode

        '1.	Name
        strContents = ""
        ' Adding 14 skips the 14 characters of class="title">, and the name runs to the next "<".
        intStartPosition = InStr(strHtmlCode, "class=""title"">") + 14
        If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strHtmlCode, "<") Else intEndPosition = 0
        If intStartPosition > 0 Then strContents = Trim(Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition))

        nodName = xmlResultDocument.CreateElement("Name")
        nodName.InnerText = strContents
        nodPerson.AppendChild(nodName)

        'Get Biography
        Dim strBiographyPageHTML As String = ""

        Try
          ' A failed biography fetch is swallowed and leaves the biography empty.
          strBiographyPageHTML = DownloadWebDataString("http://www.imdb.com/name/" & strIdentifier & "/bio")
        Catch ex As Exception
        End Try

        '2.	Biography

        Dim strBiography As String = ""

        If strBiographyPageHTML <> "" Then
          If InStr(strBiographyPageHTML, "Mini biography") <> 0 Then
            If InStr(InStr(strBiographyPageHTML, "Mini biography"), strBiographyPageHTML, "<p class=""biopar"">") <> 0 Then
              ' The biography starts after the first <p class="biopar"> (18 characters) that
              ' follows the "Mini biography" heading and runs to the next "<hr".
              intStartPosition = InStr(InStr(strBiographyPageHTML, "Mini biography"), strBiographyPageHTML, "<p class=""biopar"">") + 18
              If intStartPosition > 0 Then intEndPosition = InStr(intStartPosition, strBiographyPageHTML, "<hr") Else intEndPosition = 0
              If intStartPosition > 0 Then
                strBiography = Mid(strBiographyPageHTML, intStartPosition, intEndPosition - intStartPosition)

                ' Replace all HTML code with the valid equivalent
                strBiography = Replace(strBiography, "<p class=""biopar"">", "")
                ' Removing the opening tags and turning each closing tag into CRLF keeps paragraph
                ' breaks; HtmlDecode then turns entities into characters.
                strBiography = Replace(strBiography, "</p>", vbCrLf)
                strBiography = HttpUtility.HtmlDecode(strBiography)
                strBiography = Trim(strBiography)
              End If
            End If
          End If
        End If

        nodBiography = xmlResultDocument.CreateElement("Biography")

        ' A CDATA section keeps the text as written even where it contains "<" or "&".
        Dim bioNode = xmlResultDocument.CreateCDataSection(strBiography)
        nodBiography.AppendChild(bioNode)

        nodPerson.AppendChild(nodBiography)

        '4.	Images
        nodImages = xmlResultDocument.CreateElement("Images")
        Dim strHeadShot As String

        If InStr(strHtmlCode, "<a name=""headshot") <> 0 Then
          ' The headshot URL is the src value after the headshot anchor; +5 skips src=" and the
          ' URL runs to the closing quote.
          intStartPosition = InStr(InStr(strHtmlCode, "<a name=""headshot"), strHtmlCode, "src=") + 5
          intEndPosition = InStr(intStartPosition, strHtmlCode, """")
          strHeadShot = Mid(strHtmlCode, intStartPosition, intEndPosition - intStartPosition)

          ' Only a URL ending in "jpg" is downloaded; any other image leaves Images empty.
          If Mid(strHeadShot, Len(strHeadShot) - 2, 3) = "jpg" Then

            Dim stmData As Stream
            Dim imgHeadShot As System.Drawing.Image

            '<IMAGE>
            Dim strUniqueFileName As String
            Dim strTempImageFileFullName As String
            '</IMAGE>

            Try
              ' A failed download is swallowed, leaving Images empty while the rest of the person
              ' is returned.
              stmData = DownloadWebDataStream(strHeadShot)

              If Not stmData Is Nothing Then

                imgHeadShot = System.Drawing.Image.FromStream(stmData)

                strUniqueFileName = System.Guid.NewGuid().ToString()

                strTempImageFileFullName = strTemporaryStorage & strUniqueFileName & ".jpg"

                imgHeadShot.Save(strTempImageFileFullName, System.Drawing.Imaging.ImageFormat.Jpeg)
                imgHeadShot.Dispose()

                ' Add the image to the image file array.
                aryReleaseFiles.Add(strTempImageFileFullName)

                ' Create IMAGE node.
                Dim nodImage As XmlNode
                nodImage = xmlResultDocument.CreateElement("Image")
                SetNodeAttribute(nodImage, "Type", "Headshot")

                ' Create LOCATION node.
                Dim nodLocation As XmlNode
                nodLocation = xmlResultDocument.CreateElement("Location")
                nodLocation.InnerText = strTempImageFileFullName
                nodImage.AppendChild(nodLocation)

                ' Append IMAGE node.
                nodImages.AppendChild(nodImage)
              End If

            Catch ex As Exception

            End Try

          End If
        End If

        ' Append IMAGE node.
        nodPerson.AppendChild(nodImages)


      Catch ex As Exception
        bolProcessCompleted = True
        Return Nothing
      End Try
    Else
      bolProcessCompleted = True
      Return Nothing
    End If

    ' Append PERSON.
    xmlResultDocument.AppendChild(nodPerson)

    ' Add return document as temporary file.
    hshReleaseFileTitles.Add(strIdentifier, aryReleaseFiles)

    ' Return XML document with result.
    bolProcessCompleted = True
    Return xmlResultDocument
  End Function

  ''' <summary>
  ''' Same cleanup as ReleaseTitle, on the same table, since persons and titles share it.
  ''' </summary>
  Public Sub ReleasePerson(ByVal strIdentifier As String) Implements MyMovies.DataProvider.ReleasePerson
    Dim aryReleaseFiles As ArrayList = hshReleaseFileTitles.Item(strIdentifier)
    Dim strReleaseFile As String

    If Not aryReleaseFiles Is Nothing Then
      For Each strReleaseFile In aryReleaseFiles
        If File.Exists(strReleaseFile) Then File.Delete(strReleaseFile)
      Next
    End If

    hshReleaseFileTitles.Remove(strIdentifier)

  End Sub

  ''' <summary>
  ''' Write-only folder path for saved cover and headshot images; it is prefixed to each file name
  ''' exactly as set.
  ''' </summary>
  Public WriteOnly Property TemporaryStorage() As String Implements MyMovies.DataProvider.TemporaryStorage
    Set(ByVal Value As String)
      strTemporaryStorage = Value
    End Set
  End Property

#End Region

#Region "DataProvider Extension"

  ''' <summary>
  ''' Holds only SearchTitle's last upload failure; the retrieve methods report failures through
  ''' CurrentProcessDescription or a Nothing return.
  ''' </summary>
  Public ReadOnly Property LastError() As String Implements MyMovies.DataProvider.LastError
    Get
      Return strLastError
    End Get
  End Property

#End Region

#Region "Private functions"

  ''' <summary>
  ''' Used for cast names: decodes entities, removes CRLF pairs and trims the ends.
  ''' </summary>
  Private Function StripeString(ByVal strInputString As String) As String
    Return Trim(Replace(HttpUtility.HtmlDecode(strInputString), vbCrLf, ""))
  End Function

  ''' <summary>
  ''' Creates the attribute from the node's own document and adds it with SetNamedItem, which
  ''' replaces an existing attribute of the same name; a Nothing node gets no attribute and the
  ''' result is False.
  ''' </summary>
  Private Function SetNodeAttribute(ByRef nodCurrent As XmlNode, ByVal strAttributeName As String, ByVal strValue As String) As Boolean
    If Not nodCurrent Is Nothing Then
      Dim tmpAttribute As XmlAttribute
      tmpAttribute = nodCurrent.OwnerDocument.CreateAttribute(strAttributeName)
      tmpAttribute.Value = strValue
      nodCurrent.Attributes.SetNamedItem(tmpAttribute)

      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Fetches a URL as text with a 10-second timeout per attempt. On any error it waits intWaitTime
  ''' milliseconds and calls itself with the next retry number, so the defaults allow six attempts
  ''' with five one-second pauses, after which it throws a new exception naming the URL and the
  ''' original error is dropped.
  ''' </summary>
  Private Function DownloadWebDataString(ByVal strUrl As String, Optional ByVal intRetryTimes As Integer = 5, Optional ByVal intWaitTime As Integer = 1000, Optional ByVal intRetryNumber As Integer = 0) As String

    Try

      Dim req As HttpWebRequest = WebRequest.Create(strUrl)
      req.Timeout = 10000
      Dim resp As WebResponse = req.GetResponse()
      Dim streamResponse As Stream = resp.GetResponseStream()
      ' The body is decoded with the platform's default encoding, whatever charset the server
      ' declares.
      Dim objEncoding As Encoding = Encoding.Default
      Dim readStream As New StreamReader(streamResponse, objEncoding)
      If Not resp Is Nothing Then
        DownloadWebDataString = readStream.ReadToEnd
        resp.Close()
      Else
        Dim loadException As New Exception("Could not load data from URL: " & strUrl)
        Throw loadException
      End If

    Catch ex As Exception
      ' intRetryNumber counts from 0, so equality with intRetryTimes is reached on the sixth
      ' failed attempt with the defaults.
      If intRetryNumber = intRetryTimes Then
        Dim loadException As New Exception("Could not load data from URL: " & strUrl)
        Throw loadException
      Else
        Thread.Sleep(intWaitTime)
        DownloadWebDataString = DownloadWebDataString(strUrl, intRetryTimes, intWaitTime, intRetryNumber + 1)
      End If
    End Try

  End Function

  ''' <summary>
  ''' Same retry scheme as DownloadWebDataString, but hands back the body as a stream for image
  ''' decoding.
  ''' </summary>
  Private Function DownloadWebDataStream(ByVal strUrl As String, Optional ByVal intRetryTimes As Integer = 5, Optional ByVal intWaitTime As Integer = 1000, Optional ByVal intRetryNumber As Integer = 0) As Stream

    Try

      Dim req As HttpWebRequest = WebRequest.Create(strUrl)
      req.Timeout = 10000
      Dim resp As WebResponse = req.GetResponse()
      If Not resp Is Nothing Then
        ' The data is handed to the caller, which reads it, for example through Image.FromStream;
        ' the response is closed so that its connection is free for the next request.
        DownloadWebDataStream = New MemoryStream
        ' The copy leaves the MemoryStream positioned at its end, which is why Position is reset
        ' to 0 below before the caller reads.
        resp.GetResponseStream().CopyTo(DownloadWebDataStream)
        resp.Close()
        DownloadWebDataStream.Position = 0
      Else
        Dim loadException As New Exception("Could not load data from URL: " & strUrl)
        Throw loadException
      End If

    Catch ex As Exception
      If intRetryNumber = intRetryTimes Then
        Dim loadException As New Exception("Could not load data from URL: " & strUrl)
        Throw loadException
      Else
        Thread.Sleep(intWaitTime)
        DownloadWebDataStream = DownloadWebDataStream(strUrl, intRetryTimes, intWaitTime, intRetryNumber + 1)
      End If
    End Try

  End Function

  ''' <summary>
  ''' Posts the values as an HTML form and decodes the reply with the default encoding; failures
  ''' follow the same wait-and-recurse retry scheme, six attempts with the defaults, before a new
  ''' exception naming the URL is thrown.
  ''' </summary>
  Private Function UploadWebDataString(ByVal strUrl As String, ByVal nvcUploadValues As NameValueCollection, Optional ByVal intRetryTimes As Integer = 5, Optional ByVal intWaitTime As Integer = 1000, Optional ByVal intRetryNumber As Integer = 0) As String

    Dim byteData As Byte()

    Try
      Dim objHttpClient As New WebClient
      byteData = objHttpClient.UploadValues(strUrl, "POST", nvcUploadValues)
      objHttpClient.Dispose()

      ' Return string.
      Return Encoding.Default.GetString(byteData)

    Catch ex As Exception
      If intRetryNumber = intRetryTimes Then
        Dim loadException As New Exception("Could not load data from URL: " & strUrl)
        Throw loadException
      Else
        Thread.Sleep(intWaitTime)
        Return UploadWebDataString(strUrl, nvcUploadValues, intRetryTimes, intWaitTime, intRetryNumber + 1)
      End If
    End Try

  End Function

#End Region

End Class ' IMDB
