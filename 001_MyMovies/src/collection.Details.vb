' Fetches title data from pluggable data providers, turns provider search results into an HTML
' table plus a matching list of JavaScript button arrays, loads actor, director and title details
' from the Access database into class fields, and stores or deletes saved filters. Provider
' objects live in hshDataProviders, which is filled lazily by LoadDataProviders the first time
' either provider method finds it empty. The search method returns the button list but leaves its
' HTML in the shared field strFocusTableHtml, so callers must read that field after the call. Each
' database method opens its own connection, builds its SQL by string concatenation and closes the
' connection before returning.
Imports System.IO
Imports System.Data.OleDb
Imports System.Web
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Web.UI
Imports System.Security.Cryptography
Imports System.Text
Imports System.Globalization

Partial Public Class collection
#Region "Local vars"


#End Region


    ''' <summary>
    ''' Returns the XML of one title from the named provider as a string. Returns Nothing when the
    ''' provider name has no entry or when the provider's RetrieveTitle gives back no document.
    ''' </summary>
    Public Function GetDataProviderTitle(ByVal strDataProviderName As String, ByVal strIdentifier As String) As String
        Dim xmlDoc As XmlDocument
        Dim objDataProvider As Object

        ' An empty provider table triggers loading. If loading adds nothing, the lookup below
        ' finds no provider and the method returns Nothing.
        If hshDataProviders.Count = 0 Then
            Call LoadDataProviders()
        End If

        ' --- Get the Data Provider
        objDataProvider = hshDataProviders.Item(strDataProviderName)
        ' objDataProvider is typed Object, so TemporaryStorage and RetrieveTitle are resolved
        ' late, at run time, against whatever provider object was stored under this name.
        If Not objDataProvider Is Nothing Then
            ' The temp folder path ends with the platform directory separator, so the provider can
            ' append file names to it directly.
            objDataProvider.TemporaryStorage = GetInstallPath() & "Temp" & IO.Path.DirectorySeparatorChar
            ' --- Get the Title
            xmlDoc = objDataProvider.RetrieveTitle(strIdentifier)

            If Not xmlDoc Is Nothing Then
                ' OuterXml includes the root element itself, not only its children.
                Return xmlDoc.OuterXml
            Else
                Return Nothing
            End If

        Else
            ' --- Object is empty, provider not found
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Builds one table row per search hit and returns the JavaScript button arrays joined by "|".
    ''' The HTML goes into strFocusTableHtml. intOrdinaryItems offsets the item numbers so these
    ''' rows are numbered after the items already on the page. The four default button values are
    ''' passed through unchanged wherever an item has no neighbour in that direction.
    ''' </summary>
    Public Function GetDataProviderSearchTable(ByVal strListType As String, ByVal strDataProviderName As String, ByVal strSearchString As String, ByVal intOrdinaryItems As Integer, Optional ByVal intDefaultButtonUp As Integer = -1, Optional ByVal intDefaultButtonDown As Integer = -1, Optional ByVal intDefaultButtonLeft As Integer = 1, Optional ByVal intDefaultButtonRight As Integer = -1) As String
        Dim xmlDoc As XmlDocument
        Dim objDataProvider As Object
        Dim xmlNodeList As XmlNodeList
        Dim xmlView As XmlNode
        Dim xmlTableTop As XmlNode
        Dim xmlTableRowStart As XmlNode
        Dim xmlItemTemplate As XmlNode
        Dim xmlItemNullTemplate As XmlNode
        Dim xmlSeperatorTemplate As XmlNode
        Dim xmlTableRowEnd As XmlNode
        Dim xmlTableBottom As XmlNode
        Dim xmlFocusClass As XmlNode
        Dim xmlNoFocusClass As XmlNode
        Dim xmlDormantClass As XmlNode
        Dim xmlTableNoFocusClass As XmlNode
        Dim xmlTableDormantClass As XmlNode
        Dim xmlOpenItemLink As XmlNode
        Dim intButtonUp As Integer
        Dim intButtonDown As Integer
        Dim intButtonLeft As Integer
        Dim intButtonRight As Integer
        Dim intCount As Integer
        Dim xmlItem As XmlNode
        Dim strButtonCode As String
        Dim strCannonicalTitle As String
        Dim strReplacedTitle As String
        Dim strTitleIdentifier As String
        Dim strHtmlIdentifier As String
        Dim strLink As String
        Dim strAllButtons As String

        If hshDataProviders.Count = 0 Then
            Call LoadDataProviders()
        End If

        strAllButtons = ""

        xmlDoc = New XmlDocument
        ' The view definitions are read from disk again on every call.
        xmlDoc.Load(GetInstallPath() & "ListViews/Views.xml")

        ' If no view has the given name, xmlView is Nothing and the next SelectSingleNode call
        ' throws a NullReferenceException before any provider is contacted.
        xmlView = xmlDoc.SelectSingleNode("views/view[@name = '" & strListType & "']")
        xmlTableTop = xmlView.SelectSingleNode("tableTop")
        xmlTableRowStart = xmlView.SelectSingleNode("tableRowStart")
        xmlItemTemplate = xmlView.SelectSingleNode("ItemTemplate")
        xmlItemNullTemplate = xmlView.SelectSingleNode("EmptyItemTemplate")
        xmlSeperatorTemplate = xmlView.SelectSingleNode("SeperatorTemplate")
        xmlTableRowEnd = xmlView.SelectSingleNode("tableRowEnd")
        xmlTableBottom = xmlView.SelectSingleNode("tableBottom")
        xmlFocusClass = xmlView.SelectSingleNode("itemFocusClass")
        xmlNoFocusClass = xmlView.SelectSingleNode("itemNoFocusClass")
        xmlDormantClass = xmlView.SelectSingleNode("itemDormantClass")
        xmlTableNoFocusClass = xmlView.SelectSingleNode("tableNoFocusClass")
        xmlTableDormantClass = xmlView.SelectSingleNode("tableDormantClass")
        ' The openItemLink text is a String.Format pattern that is filled in once per item below.
        xmlOpenItemLink = xmlView.SelectSingleNode("openItemLink")

        ' --- Get the Data Provider
        objDataProvider = hshDataProviders.Item(strDataProviderName)
        ' The provider is recorded as LastDataProvider only when it exists, so a failed lookup
        ' leaves the earlier setting in place.
        If Not objDataProvider Is Nothing Then
            ' --- Add the Data Provider to where it was last time
            ' --- We save it so when we get to the Movie Details view we know what data provider is the one being used.
            Call SetConfiguration("LastDataProvider", strDataProviderName)


            ' --- Get the titles
            xmlDoc = objDataProvider.SearchTitle(strSearchString)

            ' --- Get the search result
            xmlNodeList = xmlDoc.SelectNodes("Titles/Title")

            ' --- Create the focus top
            strFocusTableHtml = ""
            ' The field is reset before use, so each call replaces the previous table instead of
            ' adding to it.
            strFocusTableHtml = strFocusTableHtml & xmlTableTop.InnerText

            ' --- Check that there are titles to process
            If Not xmlNodeList Is Nothing Then
                ' --- Creates the movie covers in the focus <td>
                ' --- Focus <table>
                ' --- Go through the titles
                For intCount = 0 To xmlNodeList.Count - 1
                    ' --- Get an item
                    xmlItem = xmlNodeList.Item(intCount)

                    ' --- Create the movie link in html format
                    strFocusTableHtml = strFocusTableHtml & xmlTableRowStart.InnerText

                    ' --- Set the variables for current item
                    intButtonUp = intDefaultButtonUp
                    ' Every item starts from the caller's defaults. Only up and down are
                    ' overridden below; left and right are never changed.
                    intButtonDown = intDefaultButtonDown
                    intButtonLeft = intDefaultButtonLeft
                    intButtonRight = intDefaultButtonRight

                    ' Item n is numbered intOrdinaryItems + n + 1. With intOrdinaryItems = 5 and
                    ' three hits, the rows are 6, 7 and 8. Row 6 keeps the default up and gets
                    ' down = 7. Row 7 gets up = 6 and down = 8. Row 8 gets up = 7 and keeps the
                    ' default down.
                    If Not intCount = 0 Then
                        intButtonUp = intOrdinaryItems + (intCount + 1) - 1
                    End If

                    ' The last hit keeps intDefaultButtonDown because it has no row below it.
                    If Not intCount = (xmlNodeList.Count - 1) Then
                        intButtonDown = intOrdinaryItems + (intCount + 1) + 1
                    End If

                    strCannonicalTitle = GetNodeAttribute(xmlItem, "name", Nothing)
                    ' The title is HTML-encoded first, so the entities inserted afterwards are not
                    ' encoded a second time. Spaces become &nbsp; and hyphens become a
                    ' non-breaking hyphen, which keeps the title on one line: "Spider-Man 2"
                    ' becomes "Spider&#8209;Man&nbsp;2".
                    strReplacedTitle = Replace(Replace(HttpUtility.HtmlEncode(strCannonicalTitle), " ", "&nbsp;"), "-", "&#8209;")

                    strTitleIdentifier = GetNodeAttribute(xmlItem, "identifier", Nothing)
                    ' The encoded identifier goes into the HTML. The raw identifier is kept for
                    ' the JavaScript array, where EscapeJavaScript handles it instead.
                    strHtmlIdentifier = HttpUtility.HtmlEncode(strTitleIdentifier)
                    ' The link pattern receives the item number twice, then the display title,
                    ' then the fixed values "", 0, 0 and "", and finally the encoded identifier at
                    ' position 7.
                    strLink = String.Format(xmlOpenItemLink.InnerText, intOrdinaryItems + (intCount + 1), intOrdinaryItems + (intCount + 1), strReplacedTitle, "", 0, 0, "", strHtmlIdentifier)

                    ' --- Create the javascript <td>
                    strButtonCode = "new Array(" & intButtonUp & "," & intButtonDown & "," & intButtonLeft & "," & intButtonRight & ",'" & xmlFocusClass.InnerText & "','" & xmlNoFocusClass.InnerText & "','" & xmlDormantClass.InnerText & "','" & xmlTableDormantClass.InnerText & "','" & xmlTableNoFocusClass.InnerText & "','','" & EscapeJavaScript(strLink) & "','" & EscapeJavaScript(strCannonicalTitle) & "','',null,null,null,null,null,'" & EscapeJavaScript(strTitleIdentifier) & "',null)"
                    ' Each array ends with a "|" separator, and the trailing one is removed before
                    ' returning. The link, title and identifier pass through EscapeJavaScript
                    ' because they sit inside single-quoted JavaScript strings. The focus,
                    ' no-focus and dormant class names are inserted as they are.
                    strAllButtons = strAllButtons & strButtonCode & "|"

                    ' --- Create the focus <td>
                    strFocusTableHtml = strFocusTableHtml & String.Format(xmlItemTemplate.InnerText, intOrdinaryItems + (intCount + 1), intCount + 1, strReplacedTitle, "", 0, 0, "", strHtmlIdentifier, intCount + 1, "")

                    ' --- End the focus <tr>
                    strFocusTableHtml = strFocusTableHtml & xmlTableRowEnd.InnerText
                Next intCount
            End If

            ' --- End the Focus <table>
            strFocusTableHtml = strFocusTableHtml & xmlTableBottom.InnerText
        Else
            ' On this path strFocusTableHtml is not touched, so it still holds whatever an earlier
            ' call left there.
            Return "Data Provider Missing (" & strDataProviderName & ")"
        End If

        ' "A|B|" becomes "A|B". When there are no hits the method returns "", while
        ' strFocusTableHtml still holds the table top and bottom.
        If Not strAllButtons = "" Then
            Return Mid(strAllButtons, 1, Len(strAllButtons) - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reads one actor row by id into the strActor and intActorPhoto fields. The id must exist: the
    ''' result of Read is not tested, so an id with no row makes the first column access throw.
    ''' </summary>
    Public Sub LoadActor(ByVal intActor As Integer)
        Dim objConnection As OleDbConnection
        Dim objCommand As OleDbCommand
        Dim objDataReader As OleDbDataReader
        Dim strSQL As String

        ' --- Create connection
        objConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")

        ' --- Open the connection
        objConnection.Open()

        ' --- Create a command to read the actor
        objCommand = objConnection.CreateCommand()

        ' The id is an Integer, so only its digits and sign reach the SQL text.
        strSQL = "SELECT nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography FROM tblActors WHERE intId = " & intActor & ";"

        ' --- Set the sql to the command
        objCommand.CommandText = strSQL
        objDataReader = objCommand.ExecuteReader()

        ' --- Read the data from the sql query
        objDataReader.Read()

        ' Text columns that are NULL become empty strings, so the fields never hold Nothing after
        ' a successful read.
        If Not objDataReader.IsDBNull(0) Then
            strActorName = objDataReader.GetString(0)
        Else
            strActorName = ""
        End If

        If Not objDataReader.IsDBNull(1) Then
            strActorPhoto = objDataReader.GetString(1)
        Else
            strActorPhoto = ""
        End If

        ' --- Default image if the photo is missing
        If File.Exists(GetDatabasePath() & "Photos\" & strActorPhoto & ".jpg") Then
            ' nvcImage holds a bare file name. The full path is the database path plus "Photos\"
            ' plus the name plus ".jpg". The stored width and height are read only when that file
            ' exists; an empty name is checked as "Photos\.jpg".
            strActorPhoto = GetDatabasePath() & "Photos\" & strActorPhoto & ".jpg"

            intActorPhotoWidth = objDataReader.GetInt32(2)
            intActorPhotoHeight = objDataReader.GetInt32(3)
        Else
            ' Without a photo file, the relative default icon path is used with a fixed size of
            ' 100 by 140.
            strActorPhoto = "Images/Actor.Icon.Default.png"

            intActorPhotoWidth = 100
            intActorPhotoHeight = 140
        End If

        If Not objDataReader.IsDBNull(4) Then
            ' Only CR LF pairs become <br>, so a lone LF in the biography is kept as it is.
            strActorBiography = Replace(objDataReader.GetString(4), vbCrLf, "<br>")
        Else
            strActorBiography = ""
        End If

        ' --- Close reader and connection
        objDataReader.Close()
        ' The reader is closed before the connection that owns it.
        objConnection.Close()
    End Sub

    ''' <summary>
    ''' Works the same way as LoadActor, but reads tblDirectors into the strDirector and
    ''' intDirectorPhoto fields. The same precondition applies: the id must exist.
    ''' </summary>
    Public Sub LoadDirector(ByVal intDirector As Integer)
        Dim objConnection As OleDbConnection
        Dim objCommand As OleDbCommand
        Dim objDataReader As OleDbDataReader
        Dim strSQL As String

        ' --- Create connection
        objConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")

        ' --- Open the connection
        objConnection.Open()

        ' --- Create a command to read the director
        objCommand = objConnection.CreateCommand()

        strSQL = "SELECT nvcName, nvcImage, intImageWidth, intImageHeight, ntxBiography FROM tblDirectors WHERE intId = " & intDirector & ";"

        ' --- Set the sql to the command
        objCommand.CommandText = strSQL
        objDataReader = objCommand.ExecuteReader()

        ' --- Read the data from the sql query
        objDataReader.Read()

        If Not objDataReader.IsDBNull(0) Then
            strDirectorName = objDataReader.GetString(0)
        Else
            strDirectorName = ""
        End If

        If Not objDataReader.IsDBNull(1) Then
            strDirectorPhoto = objDataReader.GetString(1)
        Else
            strDirectorPhoto = ""
        End If

        ' --- Default image if the photo is missing
        If File.Exists(GetDatabasePath() & "Photos\" & strDirectorPhoto & ".jpg") Then
            strDirectorPhoto = GetDatabasePath() & "Photos\" & strDirectorPhoto & ".jpg"

            intDirectorPhotoWidth = objDataReader.GetInt32(2)
            intDirectorPhotoHeight = objDataReader.GetInt32(3)
        Else
            ' Directors without a photo file get the same default icon as actors.
            strDirectorPhoto = "Images/Actor.Icon.Default.png"

            intDirectorPhotoWidth = 100
            intDirectorPhotoHeight = 140
        End If

        If Not objDataReader.IsDBNull(4) Then
            strDirectorBiography = Replace(objDataReader.GetString(4), vbCrLf, "<br>")
        Else
            strDirectorBiography = ""
        End If

        ' --- Close reader and connection
        objDataReader.Close()
        objConnection.Close()
    End Sub

    ''' <summary>
    ''' Loads one title into the strItem, intItem and bolItem fields, then builds its genre list.
    ''' Both queries use a single connection, in that order.
    ''' </summary>
    Public Sub LoadTitle(ByVal intTitle As Integer)
        Dim objConnection As OleDbConnection
        Dim objCommand As OleDbCommand
        Dim objDataReader As OleDbDataReader
        Dim strSQL As String

        ' --- Create connection
        objConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")

        ' --- Open the connection
        objConnection.Open()

        ' --- Create a command to read the title
        objCommand = objConnection.CreateCommand()

        ' The certification is joined through the WHERE clause, so a title whose intCertification
        ' matches no tblCertifications row returns no row, just like an unknown title id.
        strSQL = "SELECT tblTitles.nvcLocalTitle, tblTitles.nvcOriginalTitle, tblTitles.ntxDescription, tblTitles.nvcDirector, tblTitles.intProductionYear, tblTitles.datDVDRelease, tblTitles.intRating, tblTitles.intRuntime, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.nvcFolder, tblTitles.nvcTagLine, tblTitles.bitWatched, tblTitles.nvcTrailerUrl, tblCertifications.nvcName, tblTitles.nvcCertificationCause, tblTitles.nvcDataProvider FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblTitles.intId = " & intTitle & ";"

        ' --- Set the sql to the command
        objCommand.CommandText = strSQL
        objDataReader = objCommand.ExecuteReader()

        ' --- Read the data from the sql query
        objDataReader.Read()

        ' --- Get the title info
        If Not objDataReader.IsDBNull(0) Then
            strItemTitle = objDataReader.GetString(0)
        Else
            strItemTitle = ""
        End If

        If Not objDataReader.IsDBNull(1) Then
            strItemOriginalTitle = objDataReader.GetString(1)
        Else
            strItemOriginalTitle = ""
        End If

        If Not objDataReader.IsDBNull(2) Then
            strItemDescription = objDataReader.GetString(2)
        Else
            strItemDescription = ""
        End If

        If Not objDataReader.IsDBNull(3) Then
            strItemDirector = objDataReader.GetString(3)
        Else
            strItemDirector = ""
        End If

        ' The year, rating, runtime, online flag, disc number and watched flag are read with no
        ' NULL check, so those columns must always hold values.
        intItemYear = objDataReader.GetInt32(4)

        ' --- Format the DVD release date with the current culture
        If Not objDataReader.IsDBNull(5) Then
            ' The date is formatted with the current culture's short date pattern. For example,
            ' under en-US, 14 March 2005 becomes "3/14/2005".
            strItemDVDRelease = objDataReader.GetDateTime(5).ToString(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
        Else
            strItemDVDRelease = ""
        End If

        intItemRating = objDataReader.GetInt32(6)
        intItemRuntime = objDataReader.GetInt32(7)

        If Not objDataReader.IsDBNull(8) Then
            strItemCover = objDataReader.GetString(8)
        Else
            strItemCover = ""
        End If

        ' The cover works like the actor photo: a bare name under "Covers\" with ".jpg" appended.
        ' If the file is missing, the default movie icon is used at 100 by 140.
        If File.Exists(GetDatabasePath() & "Covers\" & strItemCover & ".jpg") Then
            strItemCover = GetDatabasePath() & "Covers\" & strItemCover & ".jpg"

            intItemCoverWidth = objDataReader.GetInt32(9)
            intItemCoverHeight = objDataReader.GetInt32(10)
        Else
            strItemCover = "Images/Movie.Icon.Default.png"

            intItemCoverWidth = 100
            intItemCoverHeight = 140
        End If

        bolItemOnline = objDataReader.GetBoolean(11)
        ' The intOfflineNumber column is stored in intItemDiscNumber.
        intItemDiscNumber = objDataReader.GetInt32(12)

        If Not objDataReader.IsDBNull(13) Then
            strItemFolder = objDataReader.GetString(13)
        Else
            strItemFolder = ""
        End If

        If Not objDataReader.IsDBNull(14) Then
            strItemTagLine = objDataReader.GetString(14)
        Else
            strItemTagLine = ""
        End If

        bolItemWatched = objDataReader.GetBoolean(15)

        If Not objDataReader.IsDBNull(16) Then
            strItemTrailer = objDataReader.GetString(16)
        Else
            strItemTrailer = ""
        End If

        If Not objDataReader.IsDBNull(17) Then
            ' The certification name comes from the joined tblCertifications row, while its cause
            ' comes from the title row.
            strItemMPAARating = objDataReader.GetString(17)
        Else
            strItemMPAARating = ""
        End If

        If Not objDataReader.IsDBNull(18) Then
            strItemMPAARatingCause = objDataReader.GetString(18)
        Else
            strItemMPAARatingCause = ""
        End If

        If Not objDataReader.IsDBNull(19) Then
            strItemDataProvider = objDataReader.GetString(19)
        Else
            strItemDataProvider = ""
        End If

        ' --- Close reader
        objDataReader.Close()

        ' --- Get the genres
        objCommand = objConnection.CreateCommand()

        ' The first reader was closed just above. An OleDb connection allows only one open reader
        ' at a time, so this second command needs that close first.
        strSQL = "SELECT tblGenres.nvcName FROM tblGenres, tblTitleGenre WHERE tblTitleGenre.intGenre = tblGenres.intId AND tblTitleGenre.intTitle = " & intTitle & ";"

        ' --- Set the sql to the command
        objCommand.CommandText = strSQL
        objDataReader = objCommand.ExecuteReader()

        strItemGenre = ""

        Do While objDataReader.Read
            If Not objDataReader.IsDBNull(0) Then
                ' Each genre name is passed through LocalizationGenreString before it is joined.
                ' NULL names are skipped.
                strItemGenre += LocalizationGenreString(objDataReader.GetString(0)) & ", "
            End If
        Loop

        If Not strItemGenre = "" Then
            ' This removes the trailing ", ": "Drama, Comedy, " becomes "Drama, Comedy". A title
            ' with no genres keeps "".
            strItemGenre = Left(strItemGenre, Len(strItemGenre) - 2)
        End If

        ' --- Close connection
        objConnection.Close()
    End Sub

#Region "Watch External Player"

    ''' <summary>
    ''' Returns the bolExternalPlayerExited flag as it was last set by other code in the class.
    ''' </summary>
    Public Function IsExternalPlayerExited() As Boolean

        Return bolExternalPlayerExited

    End Function

#End Region

#Region "Filters"

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, and turns each
    ''' "|" into "/". For example, "Rock 'n' Roll|Live" becomes "Rock ''n'' Roll/Live". No return
    ''' type is declared, so the result comes back as Object.
    ''' </summary>
    Private Shared Function SecureSQL(ByVal strValue As String)

        Dim strNewValue As String

        ' --- Replace signs reserved for commands.
        strNewValue = Replace(strValue, "'", "''")
        strNewValue = Replace(strNewValue, "|", "/")

        Return strNewValue
    End Function

    ''' <summary>
    ''' Inserts a filter row, takes the new row's id, then adds one tblFilterGenre row per genre id
    ''' in the "|"-separated strGenres. It returns True on success. Any database or conversion error
    ''' passes on to the caller after the Finally block closes the connection.
    ''' </summary>
    Public Function CreateFilter(ByVal strName As String, ByVal intOnline As Integer, ByVal intWatched As Integer, ByVal intLentOut As Integer, ByVal intMinProductionYear As Integer, ByVal intMaxProductionYear As Integer, ByVal intMinRuntime As Integer, ByVal intMaxRuntime As Integer, ByVal intMinRating As Integer, ByVal intMaxRating As Integer, ByVal intMinCertification As Integer, ByVal intMaxCertification As Integer, ByVal strGenres As String) As Boolean
        Dim objConnection As OleDbConnection
        Dim objCommand As OleDbCommand
        Dim intFilterId As Integer

        Dim strItems As String()
        Dim strItem As String

        ' --- Create connection
        objConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")

        ' --- Open the connection
        objConnection.Open()
        Try
            objCommand = objConnection.CreateCommand()
            ' Only the name goes through SecureSQL. The Integer arguments are concatenated
            ' directly.
            objCommand.CommandText = "INSERT INTO tblFilters (nvcName, intOnline, intWatched, intLentOut, intMinProductionYear, intMaxProductionYear, intMinRuntime, intMaxRuntime, intMinRating, intMaxRating, intMinCertification, intMaxCertification) VALUES ('" & SecureSQL(strName) & "'," & intOnline & "," & intWatched & "," & intLentOut & "," & intMinProductionYear & ", " & intMaxProductionYear & ", " & intMinRuntime & ", " & intMaxRuntime & ", " & intMinRating & ", " & intMaxRating & ", " & intMinCertification & ", " & intMaxCertification & ")"
            objCommand.ExecuteNonQuery()

            objCommand = objConnection.CreateCommand()
            ' ExecuteScalar returns the first column of the first row, which here is the highest
            ' intId. That value is used as the id of the filter just inserted.
            objCommand.CommandText = "SELECT intId FROM tblFilters ORDER BY intId DESC;"
            intFilterId = CInt(objCommand.ExecuteScalar)

            ' "3|7|" splits into "3", "7" and "", and the empty item is skipped below. An empty
            ' strGenres adds no genre rows. A non-numeric item makes CInt throw an
            ' InvalidCastException after the filter row has already been written.
            strItems = strGenres.Split("|"c)

            For Each strItem In strItems
                If Not strItem = "" Then
                    objCommand = objConnection.CreateCommand()
                    objCommand.CommandText = "INSERT INTO tblFilterGenre (intFilter, intGenre) VALUES (" & intFilterId & ", " & CInt(strItem) & ")"
                    objCommand.ExecuteNonQuery()
                End If
            Next strItem

            Return True
        Finally
            ' The connection is closed even when an insert fails. Rows written before the failure
            ' stay in the database because no transaction wraps them.
            objConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the filter row and then its genre links. It always returns True, including for an id
    ''' that matched no rows.
    ''' </summary>
    Public Function RemoveFilter(ByVal intItemId As Integer) As Boolean
        Dim objConnection As OleDbConnection
        Dim objCommand As OleDbCommand

        ' --- Create connection
        objConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")

        ' --- Open the connection
        objConnection.Open()

        objCommand = objConnection.CreateCommand()
        objCommand.CommandText = "DELETE FROM tblFilters WHERE intId = " & intItemId
        objCommand.ExecuteNonQuery()

        objCommand = objConnection.CreateCommand()
        objCommand.CommandText = "DELETE FROM tblFilterGenre WHERE intFilter = " & intItemId
        objCommand.ExecuteNonQuery()

        objConnection.Close()

        Return True
    End Function

#End Region
End Class
