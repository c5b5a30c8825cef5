' Stand-in for the web sites that the data provider (002's IMDB) and the update check read, which
' can't be reached from here: the film site's search and title pages, the title, trailer, person and
' biography pages with their /r/ redirect to the shop, the shop's item page and item lookup XML,
' the trailer redirect, the cover and headshot images, and the program's version file. A small
' HTTP server on loopback, reached as the programs' proxy (http_proxy), that builds each page on
' request from its data file site.xml.
'   mono WebSite.exe [port [stdin]]   (port 8118 by default; with stdin, it stops when its
'                                      standard input closes, as when the tests that started it end)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Web

Public Module Server

    ''' <summary>
    ''' Main loads it once before any connection is accepted; after that, the connection threads
    ''' only read it.
    ''' </summary>
    Private xmlSite As New XmlDocument

    Public Sub Main(ByVal args() As String)
        ' It is read from the executable's own directory, so site.xml must sit beside WebSite.exe;
        ' a missing file throws before the port opens.
        xmlSite.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.xml"))
        Dim intPort As Integer = If(args.Length > 0, CInt(args(0)), 8118)
        Dim objListener As New TcpListener(IPAddress.Loopback, intPort)
        objListener.Start()
        Console.WriteLine("Stand-in web site on 127.0.0.1:" & intPort)
        ' ReadToEnd blocks until standard input reaches its end; Environment.Exit then ends the
        ' whole process, including the accept loop and any open connections.
        If args.Length > 1 AndAlso args(1) = "stdin" Then
            Dim objWatch As New Thread(Sub()
                                           Console.In.ReadToEnd()
                                           Environment.Exit(0)
                                       End Sub)
            objWatch.IsBackground = True
            objWatch.Start()
        End If
        ' The loop never ends by itself; each connection runs on its own background thread, so a
        ' slow client doesn't hold up the next accept.
        Do
            Dim objClient As TcpClient = objListener.AcceptTcpClient()
            Dim objThread As New Thread(Sub() Serve(objClient))
            objThread.IsBackground = True
            objThread.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal objClient As TcpClient)
        Using objClient
            Dim stmNetwork As NetworkStream = objClient.GetStream()
            ' Headers and body both go through this reader. It buffers ahead, so reading the body
            ' from stmNetwork would miss bytes it has already taken. With ASCII each byte is one
            ' character, so Content-Length matches the count of characters read.
            Dim objReader As New StreamReader(stmNetwork, Encoding.ASCII)
            Dim astrRequest() As String = Split(objReader.ReadLine(), " ")
            ' A connection closed before it sent a request is let go.
            If astrRequest.Length < 3 Then Return
            Dim strHost As String = ""
            Dim intLength As Integer = 0
            Dim strLine As String = objReader.ReadLine()
            ' VB compares Nothing as equal to an empty string, so a connection that closes before
            ' the blank line also ends this loop.
            Do While strLine <> ""
                Dim strName As String = LCase(Split(strLine, ":")(0))
                Dim strValue As String = Trim(Mid(strLine, InStr(strLine, ":") + 1))
                If strName = "host" Then strHost = strValue
                If strName = "content-length" Then intLength = CInt(strValue)
                ' Any Expect header gets 100 Continue at once, so a client that waits for it
                ' before sending its body goes on.
                If strName = "expect" Then Send(stmNetwork, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                strLine = objReader.ReadLine()
            Loop
            ' With no Content-Length the upper bound is -1, which gives an empty array, and the
            ' form below parses as empty.
            Dim achrBody(intLength - 1) As Char
            If intLength > 0 Then objReader.ReadBlock(achrBody, 0, intLength)

            ' A proxy is sent the whole address; a plain request names its host in a header.
            Dim objUrl As Uri = If(astrRequest(1).StartsWith("http://"), New Uri(astrRequest(1)), New Uri("http://" & strHost & astrRequest(1)))
            Dim objResponse As Response
            Try
                objResponse = Route(objUrl, HttpUtility.ParseQueryString(New String(achrBody)))
            Catch ex As Exception
                ' An address the site doesn't have, such as /name/ without an id.
                objResponse = NotFound()
            End Try
            ' Content-Length counts the body's already encoded bytes; Connection: close matches
            ' the Using, which closes the socket after this one response.
            Dim strHead As String = "HTTP/1.1 " & objResponse.Status & vbCrLf & _
                "Content-Type: " & objResponse.ContentType & vbCrLf & _
                "Content-Length: " & objResponse.Body.Length & vbCrLf & _
                If(objResponse.Location Is Nothing, "", "Location: " & objResponse.Location & vbCrLf) & _
                "Connection: close" & vbCrLf & vbCrLf
            Send(stmNetwork, strHead)
            stmNetwork.Write(objResponse.Body, 0, objResponse.Body.Length)
        End Using
    End Sub

    Private Sub Send(ByVal stmNetwork As Stream, ByVal strText As String)
        Dim abytText() As Byte = Encoding.ASCII.GetBytes(strText)
        stmNetwork.Write(abytText, 0, abytText.Length)
    End Sub

    ''' <summary>
    ''' The defaults make a 200 HTML page with an empty body; the /r/ redirect sets only Status and
    ''' Location.
    ''' </summary>
    Private Class Response
        Public Status As String = "200 OK"
        Public ContentType As String = "text/html; charset=utf-8"
        Public Body() As Byte = {}
        Public Location As String = Nothing
    End Class

    Private Function Page(ByVal strHtml As String, Optional ByVal strType As String = "text/html; charset=utf-8") As Response
        Return New Response With {.Body = Encoding.UTF8.GetBytes(strHtml), .ContentType = strType}
    End Function

    Private Function NotFound() As Response
        Return New Response With {.Status = "404 Not Found", .Body = Encoding.UTF8.GetBytes("<html><body>Not found</body></html>")}
    End Function

    ''' <summary>
    ''' SelectSingleNode gives Nothing when no node matches, and CType passes it through, so callers
    ''' test the result for Nothing.
    ''' </summary>
    Private Function Find(ByVal strXPath As String) As XmlElement
        Return CType(xmlSite.SelectSingleNode(strXPath), XmlElement)
    End Function

    ''' <summary>
    ''' Markup characters escaped; letters such as æ stay as they are, as the sites send them.
    ''' </summary>
    Private Function H(ByVal strText As String) As String
        ' & is replaced first, so the entities added after it aren't escaped again: <b> becomes
        ' &lt;b&gt;. Route also runs path and query values through H before putting them inside an
        ' XPath '...' literal, so an apostrophe arrives as &#39;, cannot end the literal, and such
        ' a value simply matches no element.
        Return strText.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&#39;")
    End Function

    Private Function Route(ByVal objUrl As Uri, ByVal nvcForm As Specialized.NameValueCollection) As Response
        Dim astrPath() As String = objUrl.AbsolutePath.Trim("/"c).Split("/"c)
        Dim nvcQuery As Specialized.NameValueCollection = HttpUtility.ParseQueryString(objUrl.Query)
        Select Case objUrl.Host & "/" & astrPath(0)
            Case "www.dvd-venner.dk/filminfo"
                ' The search text comes in the posted form field search; other filminfo pages pick
                ' a film by dvd_id. Val keeps only the leading number, so dvd_id=1002 looks up
                ' [@id = '1002'] and a missing dvd_id looks up id 0.
                If astrPath(1) = "find_dvd.asp" Then Return Search(nvcForm("search"))
                Return FilmPage(Find("/site/film[@id = '" & Val(nvcQuery("dvd_id")) & "']"))
            Case "www.imdb.com/title"
                Dim xmlFilm As XmlElement = Find("/site/film[@imdb = '" & H(astrPath(1)) & "']")
                If astrPath.Length > 2 AndAlso astrPath(2) = "trailers" Then Return TrailersPage(xmlFilm)
                Return InfoPage(xmlFilm)
            Case "www.imdb.com/name"
                Dim xmlPerson As XmlElement = Find("/site/person[@id = '" & H(astrPath(1)) & "']")
                If xmlPerson Is Nothing Then Return NotFound()
                If astrPath.Length > 2 AndAlso astrPath(2) = "bio" Then
                    Return Page("<html><body><h5>Mini biography</h5><p class=""biopar"">" & H(xmlPerson.InnerText) & "</p><hr></body></html>")
                End If
                ' The headshot file is named after the person id, which the ia.media-imdb.com
                ' route checks against site.xml.
                Return Page("<html><body><h1 class=""title"">" & H(xmlPerson.GetAttribute("name")) & "</h1>" & _
                    "<a name=""headshot"" href=""photogallery""><img src=""http://ia.media-imdb.com/images/" & xmlPerson.GetAttribute("id") & ".jpg"" height=""140"" width=""100""></a></body></html>")
            Case "www.imdb.com/r"
                ' The info page links /r/amazon/ASIN, so astrPath(2) is the ASIN.
                Return New Response With {.Status = "302 Found", .Location = "http://www.amazon.com/exec/obidos/tg/detail/-/" & astrPath(2) & "/"}
            Case "www.amazon.com/exec"
                ' /exec/obidos/tg/detail/-/ASIN/ splits into exec, obidos, tg, detail, - and ASIN,
                ' so index 5 is the ASIN.
                Return Page("<html><body>You clicked on this item... <a href=""http://www.amazon.com/exec/obidos/tg/detail/-/" & H(astrPath(5)) & "/"">DVD</a></body></html>")
            Case "webservices.amazon.com/onca"
                ' An unknown ItemId still gets a 200 response, with an empty Items element.
                Dim xmlFilm As XmlElement = Find("/site/film[@asin = '" & H(nvcQuery("ItemId")) & "']")
                Dim strItem As String = ""
                If xmlFilm IsNot Nothing Then
                    strItem = "<Item><ASIN>" & xmlFilm.GetAttribute("asin") & "</ASIN><LargeImage><URL>http://images.amazon.com/images/P/" & xmlFilm.GetAttribute("asin") & ".01.LZZZZZZZ.jpg</URL></LargeImage></Item>"
                End If
                Return Page("<?xml version=""1.0"" encoding=""utf-8""?><ItemLookupResponse><Items>" & strItem & "</Items></ItemLookupResponse>", "text/xml; charset=utf-8")
            Case "images.amazon.com/images"
                ' Cover names are ASIN.01.LZZZZZZZ.jpg, as the item lookup builds them; the part
                ' before the first dot must be a known film's ASIN.
                If Find("/site/film[@asin = '" & H(Split(astrPath(2), ".")(0)) & "']") Is Nothing Then Return NotFound()
                Return Jpeg(300, 420, astrPath(2))
            Case "ia.media-imdb.com/images"
                If Find("/site/person[@id = '" & H(Split(astrPath(1), ".")(0)) & "']") Is Nothing Then Return NotFound()
                Return Jpeg(100, 140, astrPath(1))
            Case "www.videodetective.net/videoad"
                ' Val keeps the leading number: 42abc gives 42, and a missing publishedid gives 0.
                Dim strId As String = CStr(Val(nvcQuery("publishedid")))
                If Find("/site/film[@trailer = '" & strId & "']") Is Nothing Then Return NotFound()
                Return Page("<ASX version=""3.0""><Entry><REF HREF=""http://www.videodetective.net/stream/" & strId & ".wmv"" /></Entry></ASX>", "video/x-ms-asf")
            Case "www.filmshelf.example/version"
                Return Page(xmlSite.DocumentElement.GetAttribute("version"), "text/plain")
        End Select
        Return NotFound()
    End Function

    ''' <summary>
    ''' The films whose local or original title holds the text, as the film site lists them; a
    ''' search without hits gets a page without the results table.
    ''' </summary>
    Private Function Search(ByVal strText As String) As Response
        ' The table is started before any film is checked and is dropped when nothing matches.
        Dim objHtml As New StringBuilder("<html><body><table><tr><td class=""Tabeloverskrift1"">Titel</td></tr>")
        Dim bolHits As Boolean = False
        For Each xmlFilm As XmlElement In xmlSite.SelectNodes("/site/film")
            ' InStr with CompareMethod.Text ignores case, and the | join tests both titles at
            ' once, so alien finds Aliens. A missing or empty search text is zero-length, which
            ' InStr finds at position 1, so every film is listed.
            If InStr(xmlFilm.GetAttribute("title") & "|" & xmlFilm.GetAttribute("original"), strText, CompareMethod.Text) > 0 Then
                ' The relative link resolves to /filminfo/film_fakta.asp and so leads back to
                ' FilmPage by id.
                objHtml.Append("<tr><td><a href=""film_fakta.asp?dvd_id=" & xmlFilm.GetAttribute("id") & """>" & H(xmlFilm.GetAttribute("title")) & "</a></td></tr>")
                bolHits = True
            End If
        Next
        If Not bolHits Then Return Page("<html><body>0 film</body></html>")
        Return Page(objHtml.Append("</table></body></html>").ToString())
    End Function

    Private Function FilmPage(ByVal xmlFilm As XmlElement) As Response
        ' A film with no description child makes InnerText throw below, and Serve answers that
        ' with a 404.
        If xmlFilm Is Nothing Then Return NotFound()
        ' A film without a page at the other site has no more-info row.
        Dim strMoreInfo As String = ""
        If xmlFilm.HasAttribute("imdb") Then strMoreInfo = "<tr><td>Mere info:</td><td><a href=""http://www.imdb.com/title/" & xmlFilm.GetAttribute("imdb") & "/"">IMDb</a></td></tr>" & vbCrLf
        Return Page("<html><body><table>" & vbCrLf & _
            "<tr><td>Dansk titel:</td><td><b>" & H(xmlFilm.GetAttribute("title")) & "</b> (" & xmlFilm.GetAttribute("year") & ")</td></tr>" & vbCrLf & _
            "<tr><td>Engelsk titel:</td><td><p class=""8p"">" & H(xmlFilm.GetAttribute("original")) & "</td></tr>" & vbCrLf & _
            "<tr><td><div align=""right"">Handling</div> <p class=""8p"">" & H(xmlFilm.SelectSingleNode("description").InnerText) & "</p></td></tr>" & vbCrLf & _
            "<tr><td>DVD release:</td><td>" & xmlFilm.GetAttribute("release") & "</td></tr>" & vbCrLf & _
            "<tr><td>Genre:</td><td><p class=""8p"">  " & H(xmlFilm.GetAttribute("genre")) & "<font size=""1""></font></td></tr>" & vbCrLf & _
            "<tr><td>Anmeldelser:</td><td><img src=""/images/stars/" & xmlFilm.GetAttribute("stars") & ".gif""> (12 medlemmers karakter)</td></tr>" & vbCrLf & _
            strMoreInfo & _
            "</table></body></html>")
    End Function

    Private Function PersonLink(ByVal strId As String) As String
        ' The id must name a person element; otherwise GetAttribute is called on Nothing and
        ' throws, and the whole page that asked for the link becomes a 404.
        Return "<a href=""/name/" & strId & "/"">" & H(Find("/site/person[@id = '" & strId & "']").GetAttribute("name")) & "</a>"
    End Function

    ''' <summary>
    ''' The title's page: runtime, MPAA rating, director, cast with roles and the shop's cover link.
    ''' </summary>
    Private Function InfoPage(ByVal xmlFilm As XmlElement) As Response
        If xmlFilm Is Nothing Then Return NotFound()
        Dim objHtml As New StringBuilder("<html><body>" & vbCrLf)
        ' The director attribute holds a person id, which PersonLink turns into a name.
        objHtml.Append("<b>Directed by</b><br>" & PersonLink(xmlFilm.GetAttribute("director")) & "<br>" & vbCrLf)
        objHtml.Append("<b>Runtime:</b> " & xmlFilm.GetAttribute("runtime") & " min<br>" & vbCrLf)
        objHtml.Append("<b><a href=""/mpaa"">MPAA</a>:</b> " & H(xmlFilm.GetAttribute("mpaa")) & "<br>" & vbCrLf)
        objHtml.Append("<table class=""cast""><tr><td colspan=""3"">Cast overview, first billed only:</td></tr>" & vbCrLf)
        For Each xmlCast As XmlElement In xmlFilm.SelectNodes("cast")
            objHtml.Append("<tr><td valign=""top"">" & PersonLink(xmlCast.GetAttribute("person")) & "</td><td valign=""top""> .... </td><td valign=""top"">" & H(xmlCast.GetAttribute("character")) & "</td></tr>" & vbCrLf)
        Next
        objHtml.Append("<tr><td colspan=""3""><a href=""fullcredits"">(more)</a></td></tr></table>" & vbCrLf)
        objHtml.Append("<a href=""/r/amazon/" & xmlFilm.GetAttribute("asin") & """><img src=""/images/amazon.gif""></a> DVD available at Amazon.com" & vbCrLf)
        Return Page(objHtml.Append("</body></html>").ToString())
    End Function

    Private Function TrailersPage(ByVal xmlFilm As XmlElement) As Response
        If xmlFilm Is Nothing Then Return NotFound()
        Return Page("<html><body><a href=""http://videodetective.com/home.asp?PublishedID=" & xmlFilm.GetAttribute("trailer") & """>Trailer</a></body></html>")
    End Function

    ''' <summary>
    ''' A JPEG image in a colour of its own for each name.
    ''' </summary>
    Private Function Jpeg(ByVal intWidth As Integer, ByVal intHeight As Integer, ByVal strName As String) As Response
        Using bmpImage As New Drawing.Bitmap(intWidth, intHeight)
            Using objGraphics As Drawing.Graphics = Drawing.Graphics.FromImage(bmpImage)
                ' Or with &HFF000000 sets the alpha byte to 255, so the fill is always opaque; the
                ' name's hash picks the colour, so one name gets one colour within a run.
                objGraphics.Clear(Drawing.Color.FromArgb(strName.GetHashCode() Or &HFF000000))
            End Using
            Using stmImage As New MemoryStream
                bmpImage.Save(stmImage, Drawing.Imaging.ImageFormat.Jpeg)
                Return New Response With {.Body = stmImage.ToArray(), .ContentType = "image/jpeg"}
            End Using
        End Using
    End Function

End Module
