' Builds a grid of focusable items for a list view. It picks a SQL query from the view mode and
' filter type, runs it against the Jet database, and lays the rows out in a table whose HTML
' pieces come from a named view in ListViews/Views.xml. The table markup accumulates in
' strFocusTableHtml, while the return value is a pipe-separated list of JavaScript Array literals,
' one per item, holding neighbour IDs for up, down, left and right, CSS class names and display
' fields. Item IDs start after intOrdinaryItems, so the grid's navigation can chain onto that many
' items placed before it. Every listing query returns the same twelve columns in the same order,
' which lets one reading loop handle titles, people, genres, years and filters.
Imports System.io
Imports System.Xml
Imports System.Data.OleDb
Imports System.Web.HttpUtility
Imports System.Math
Imports System.text
Partial Public Class collection

    ''' <summary>
    ''' intColumns sets the grid width, and intOrdinaryItems offsets every item ID. The four
    ''' intDefaultButton values are the navigation targets used where an item sits on an edge of the
    ''' grid. bolRestricted caps certifications at GetMaxRestriction(); otherwise the cap is 10.
    ''' When the query finds no rows, the result is an empty string.
    ''' </summary>
    Public Function GetFocusTable(ByVal strViewMode As String, ByVal strListType As String, ByVal strOrderBy As String, ByVal strOrderDirection As String, ByVal strFilterType As String, ByVal strFilterValue As String, ByVal intColumns As Integer, ByVal intOrdinaryItems As Integer, Optional ByVal bolOnlineOnly As Boolean = False, Optional ByVal bolWatchedOnly As Boolean = False, Optional ByVal bolRestricted As Boolean = True, Optional ByVal intDefaultButtonUp As Integer = -1, Optional ByVal intDefaultButtonDown As Integer = -1, Optional ByVal intDefaultButtonLeft As Integer = 1, Optional ByVal intDefaultButtonRight As Integer = -1) As String

        Dim intElements As Integer
        Dim intElement As Integer
        Dim intRows As Integer
        Dim intRow As Integer
        Dim intColumn As Integer
        Dim xmlNodeEmptyItemTemplate As XmlNode
        Dim xmlNodeFirstAndSecondSeperatorTemplate As XmlNode
        Dim xmlNodeFocusClass As XmlNode
        Dim xmlNodeDormantClass As XmlNode
        Dim xmlNodeNoFocusClass As XmlNode
        Dim xmlNodeSeperatorTemplate As XmlNode
        Dim xmlNodeTableNoFocusClass As XmlNode
        Dim xmlNodeTableDormantClass As XmlNode
        Dim xmlNodeOpenItemLink As XmlNode
        Dim xmlNodeItemTemplate As XmlNode
        Dim xmlNodeTableBottom As XmlNode
        Dim xmlNodeTableRowEnd As XmlNode
        Dim xmlNodeTableRowStart As XmlNode
        Dim xmlNodeTableTop As XmlNode
        Dim xmlNodeView As XmlNode
        Dim cmdOleDbCommand As OleDbCommand
        Dim conOleDb As OleDbConnection
        Dim dataAdapter As OleDbDataAdapter
        Dim dsData As DataSet
        Dim oleReader As OleDbDataReader
        ' Collects one JavaScript Array literal per item, each followed by "|". The trailing
        ' separator is removed at the return.
        Dim strFocusList As String = ""
        Dim intMaxRestriction As Integer
        ' intMaxRestriction is compared against tblCertifications.intSort in most title-based
        ' queries, so only certifications sorting at or below it are listed.
        If bolRestricted = True Then
            intMaxRestriction = CInt(GetMaxRestriction())
        Else
            intMaxRestriction = 10
        End If
        ' Val keeps only the leading number, so the value concatenated into the SQL below is
        ' always numeric. For example, "12abc" becomes "12" and "" becomes "0".
        strFilterValue = CStr(Val(strFilterValue))
        ' Removes everything except word characters, dots, commas and whitespace, so the ORDER BY
        ' clause can hold only column names and lists of them.
        If Not strOrderBy Is Nothing Then strOrderBy = System.Text.RegularExpressions.Regex.Replace(strOrderBy, "[^\w\.,\s]", "")
        ' Any value other than DESC, after trimming and ignoring case, is replaced by ASC. A value
        ' such as " desc" is left as given and still sorts descending.
        If UCase(Trim(strOrderDirection)) <> "DESC" Then strOrderDirection = "ASC"
        ' Opens the Access database mymovies.mdb in the database folder through the Jet OLE DB
        ' provider. The connection stays open until one of the two returns.
        conOleDb = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        conOleDb.Open()
        cmdOleDbCommand = conOleDb.CreateCommand()
        Dim strConditions As String = ""
        ' strConditions collects extra WHERE conditions that are appended to the queries below.
        ' The watched flag keeps only titles whose bitWatched is False.
        If bolOnlineOnly Then strConditions &= " AND tblTitles.bitOnline = True"
        If bolWatchedOnly Then strConditions &= " AND tblTitles.bitWatched = False"
        ' Each listing query aliases its columns to the same twelve positions: id, name, image,
        ' width, height, online, offline number, rating, column 8, year, certification and column
        ' 11. Views without a source for a column select a constant in its place.
        Select Case strViewMode
            Case "Titles"
                Select Case strFilterType
                    Case "Actor"
                        ' Titles linked to the actor whose ID is strFilterValue through
                        ' tblTitleActor.
                        cmdOleDbCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName, '' As nvcCharacter FROM tblTitles, tblActors, tblTitleActor, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblActors.intId = " & strFilterValue & strConditions & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                    Case "Director"
                        cmdOleDbCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName, '' As nvcCharacter FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intDirector = " & strFilterValue & strConditions & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                    Case "Genre"
                        ' Titles tagged with the genre strFilterValue.
                        cmdOleDbCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName, '' As nvcCharacter FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId IN (SELECT intTitle FROM tblTitleGenre WHERE intGenre = " & strFilterValue & ")" & strConditions & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                    Case "Genres"
                        ' Titles sharing at least one genre with the title whose ID is
                        ' strFilterValue.
                        cmdOleDbCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName, '' As nvcCharacter FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId IN (SELECT intTitle FROM tblTitleGenre WHERE intGenre IN (SELECT intGenre FROM tblTitleGenre WHERE intTitle = " & strFilterValue & "))" & strConditions & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                    Case "Year"
                        cmdOleDbCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName, '' As nvcCharacter FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intProductionYear = " & strFilterValue & strConditions & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                    Case "LastAdded"
                        ' The inner TOP 50 picks titles using the same sort as the outer query,
                        ' and both levels apply strConditions. The outer query then applies the
                        ' certification cap and re-sorts those titles.
                        cmdOleDbCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName, '' As nvcCharacter FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId IN (SELECT TOP 50 tblTitles.intID FROM tblTitles WHERE tblTitles.intId <> 0" & strConditions & " ORDER BY " & strOrderBy & " " & strOrderDirection & ")" & strConditions & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                    Case "Filter"
                        ' Loads the saved filter row whose ID is strFilterValue. Its ten columns
                        ' are read by position below.
                        cmdOleDbCommand.CommandText = "SELECT tblFilters.intOnline, tblFilters.intWatched, tblFilters.intMinProductionYear, tblFilters.intMaxProductionYear, intMinRuntime, intMaxRuntime, intMinRating, intMaxRating, intMinCertification, intMaxCertification FROM tblFilters WHERE intId = " & strFilterValue
                        oleReader = cmdOleDbCommand.ExecuteReader()
                        If oleReader.Read Then
                            ' A found filter discards the online and watched conditions built from
                            ' the parameters and rebuilds strConditions from the filter row alone.
                            ' When no row matches, the parameter-based conditions stay in force.
                            strConditions = ""
                            ' Online codes are 0 for online only, 1 for offline only and 2 for
                            ' either.
                            Select Case CInt(oleReader.GetValue(0))
                                Case 0
                                    strConditions &= " AND tblTitles.bitOnline = True"
                                Case 1
                                    strConditions &= " AND tblTitles.bitOnline = False"
                                Case 2
                                    strConditions &= " AND (tblTitles.bitOnline = True OR tblTitles.bitOnline = False)"
                            End Select
                            ' Watched codes are 0 for watched only, 1 for unwatched only and 2 for
                            ' either.
                            Select Case CInt(oleReader.GetValue(1))
                                Case 0
                                    strConditions &= " AND tblTitles.bitWatched = True"
                                Case 1
                                    strConditions &= " AND tblTitles.bitWatched = False"
                                Case 2
                                    strConditions &= " AND (tblTitles.bitWatched = True OR tblTitles.bitWatched = False)"
                            End Select
                            Dim intMinProductionYear As Integer
                            ' A null minimum year becomes 0 and a null maximum becomes 9999, so a
                            ' missing bound does not narrow the year range.
                            If Not oleReader.IsDBNull(2) Then
                                intMinProductionYear = CInt(oleReader.GetValue(2))
                            Else
                                intMinProductionYear = 0
                            End If
                            strConditions &= " AND tblTitles.intProductionYear >= " & intMinProductionYear
                            Dim intMaxProductionYear As Integer
                            If Not oleReader.IsDBNull(3) Then
                                intMaxProductionYear = CInt(oleReader.GetValue(3))
                            Else
                                intMaxProductionYear = 9999
                            End If
                            strConditions &= " AND tblTitles.intProductionYear <= " & intMaxProductionYear
                            Dim intMinRuntime As Integer
                            intMinRuntime = CInt(oleReader.GetValue(4))
                            strConditions &= " AND tblTitles.intRuntime >= " & intMinRuntime
                            Dim intMaxRuntime As Integer
                            intMaxRuntime = CInt(oleReader.GetValue(5))
                            strConditions &= " AND tblTitles.intRuntime <= " & intMaxRuntime
                            Dim intMinRating As Integer
                            intMinRating = CInt(oleReader.GetValue(6))
                            strConditions &= " AND tblTitles.intRating >= " & intMinRating
                            Dim intMaxRating As Integer
                            intMaxRating = CInt(oleReader.GetValue(7))
                            strConditions &= " AND tblTitles.intRating <= " & intMaxRating
                            Dim intMinCertification As Integer
                            intMinCertification = CInt(oleReader.GetValue(8))
                            strConditions &= " AND tblCertifications.intSort >= " & intMinCertification
                            Dim intMaxCertification As Integer
                            intMaxCertification = CInt(oleReader.GetValue(9))
                            strConditions &= " AND tblCertifications.intSort <= " & intMaxCertification
                        End If
                        ' The filter reader is closed before the title query runs on the same
                        ' connection. A fresh command is then created for that query.
                        oleReader.Close()
                        cmdOleDbCommand = conOleDb.CreateCommand()
                        ' Besides strConditions, a title must carry at least one genre linked to
                        ' this filter in tblFilterGenre. A filter with no linked genres therefore
                        ' lists nothing.
                        cmdOleDbCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName, '' As nvcCharacter FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId <> 0" & strConditions & " AND tblTitles.intId IN (SELECT tblTitleGenre.intTitle FROM tblFilterGenre, tblTitleGenre WHERE tblFilterGenre.intGenre = tblTitleGenre.intGenre AND tblFilterGenre.intFilter = " & strFilterValue & ") ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                    Case Else
                        ' Without a recognised filter type, all titles other than ID 0 that pass
                        ' the certification cap and strConditions are listed.
                        cmdOleDbCommand.CommandText = "SELECT tblTitles.intId, tblTitles.nvcLocalTitle, tblTitles.nvcCover, tblTitles.intCoverWidth, tblTitles.intCoverHeight, tblTitles.bitOnline, tblTitles.intOfflineNumber, tblTitles.intRating, tblTitles.nvcTagLine, tblTitles.intProductionYear, tblCertifications.nvcName As nvcCertificationName, '' As nvcCharacter FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId <> 0" & strConditions & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                End Select
            Case "DirectorAndActors"
                Select Case strFilterType
                    Case "Title"
                        ' The title's director, if named, comes first, followed by its actors with
                        ' their character names in column 11. Each person must also appear in some
                        ' title that passes strConditions. The ORDER BY sits inside the second
                        ' part of the UNION ALL.
                        cmdOleDbCommand.CommandText = "(SELECT tblDirectors.intId, tblDirectors.nvcName, tblDirectors.nvcImage, tblDirectors.intImageWidth, tblDirectors.intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName, '' As nvcCharacter FROM tblDirectors, tblTitles WHERE tblDirectors.intId = tblTitles.intDirector AND tblTitles.intId = " & strFilterValue & " AND tblDirectors.nvcName <> '' AND tblDirectors.intId IN (SELECT intDirector FROM tblTitles WHERE tblTitles.intId <> 0" & strConditions & ")) UNION ALL (SELECT tblActors.intID, tblActors.nvcName, tblActors.nvcImage, tblActors.intImageWidth, tblActors.intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName, tblTitleActor.nvcCharacter FROM tblActors, tblTitleActor WHERE tblTitleActor.intActor = tblActors.intID AND tblTitleActor.intTitle = " & strFilterValue & " AND tblActors.intId IN (SELECT DISTINCT tblActors.intId FROM tblActors, tblTitles, tblTitleActor WHERE tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblTitles.intId <> 0" & strConditions & ") ORDER BY " & strOrderBy & " " & strOrderDirection & ");"
                End Select
            Case "Actors"
                Select Case strFilterType
                    Case "Title"
                        ' Actors of the title strFilterValue, with their character name in column
                        ' 11. Only actors who appear in at least one title passing strConditions
                        ' are included.
                        cmdOleDbCommand.CommandText = "SELECT tblActors.intID, tblActors.nvcName, tblActors.nvcImage, tblActors.intImageWidth, tblActors.intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName, tblTitleActor.nvcCharacter FROM tblActors, tblTitleActor WHERE tblTitleActor.intActor = tblActors.intID AND tblTitleActor.intTitle = " & strFilterValue & " AND tblActors.intId IN (SELECT DISTINCT tblActors.intId FROM tblActors, tblTitles, tblTitleActor WHERE tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblTitles.intId <> 0" & strConditions & ")  ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                    Case Else
                        ' Actors linked to at least two titles in tblTitleActor, counted without
                        ' strConditions, who also appear in a title that passes strConditions.
                        cmdOleDbCommand.CommandText = "SELECT intId, nvcName, nvcImage, intImageWidth, intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName, '' As nvcCharacter FROM tblActors WHERE (SELECT Count(intTitle) FROM tblTitleActor WHERE intActor = tblActors.IntId) >= 2 AND tblActors.intId IN (SELECT DISTINCT tblActors.intId FROM tblActors, tblTitles, tblTitleActor WHERE tblTitles.intId = tblTitleActor.intTitle AND tblActors.intId = tblTitleActor.intActor AND tblTitles.intId <> 0" & strConditions & ") ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
                End Select
            Case "Directors"
                ' Named directors of at least one title that passes strConditions.
                cmdOleDbCommand.CommandText = "SELECT intId, nvcName, nvcImage, intImageWidth, intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName, '' As nvcCharacter FROM tblDirectors WHERE tblDirectors.nvcName <> '' AND tblDirectors.intId IN (SELECT intDirector FROM tblTitles WHERE tblTitles.intId <> 0" & strConditions & ") ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
            Case "TopActors"
                ' The 100 actors with the most titles passing strConditions, with ties ordered by
                ' actor ID. The outer query then re-sorts them by strOrderBy.
                cmdOleDbCommand.CommandText = "SELECT intId, nvcName, nvcImage, intImageWidth, intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName, '' As nvcCharacter FROM tblActors WHERE tblActors.intId IN (SELECT TOP 100 intActor FROM tblTitles, tblTitleActor, tblActors WHERE tblTitleActor.intTitle = tblTitles.intId AND tblActors.intId = tblTitleActor.intActor AND tblTitles.intId <> 0" & strConditions & " GROUP BY intActor ORDER BY COUNT(intTitle) DESC, intActor) ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
            Case "TopDirectors"
                ' The same top-100 ranking for named directors, counting their titles that pass
                ' strConditions.
                cmdOleDbCommand.CommandText = "SELECT intId, nvcName, nvcImage, intImageWidth, intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName, '' As nvcCharacter FROM tblDirectors WHERE tblDirectors.intId IN (SELECT TOP 100 intDirector FROM tblTitles, tblDirectors WHERE tblDirectors.intId = tblTitles.intDirector AND tblDirectors.nvcName <> ''" & strConditions & " GROUP BY intDirector ORDER BY COUNT(tblTitles.intId) DESC, intDirector) ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
            Case "Genres"
                ' Genres used by at least one title under the certification cap. Their names are
                ' localized while the items are read.
                cmdOleDbCommand.CommandText = "SELECT DISTINCT tblGenres.intId, tblGenres.nvcName, '' As nvcImage, 0 As intImageWidth, 0 As intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName, '' As nvcCharacter FROM tblGenres, tblTitles, tblTitleGenre, tblCertifications WHERE tblTitleGenre.intTitle = tblTitles.intId AND tblTitleGenre.intGenre = tblGenres.intId AND tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & strConditions & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
            Case "Years"
                ' Each distinct production year serves as both the ID and the name of its item.
                cmdOleDbCommand.CommandText = "SELECT DISTINCT intProductionYear As intID, intProductionYear As nvcName, '' As nvcImage, 0 As intImageWidth, 0 As intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName, '' As nvcCharacter FROM tblTitles, tblCertifications WHERE tblCertifications.intId = tblTitles.intCertification AND tblCertifications.intSort <= " & intMaxRestriction & " AND tblTitles.intId <> 0" & strConditions & " ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
            Case "Filters"
                ' Saved filters are listed without the certification cap or strConditions.
                cmdOleDbCommand.CommandText = "SELECT intId, nvcName, '' As nvcImage, 0 As intImageWidth, 0 As intImageHeight, 0 As bitOnline, 0 As intOfflineNumber, -1 As intRating, '' As nvcTagLine, 0 As intProductionYear, '' As nvcCertificationName, '' As nvcCharacter FROM tblFilters ORDER BY " & strOrderBy & " " & strOrderDirection & ";"
        End Select

        ' Fill is used only for its return value, the number of rows. The grid size is computed
        ' from that number before any row is read.
        dataAdapter = New OleDbDataAdapter(cmdOleDbCommand)
        dsData = New DataSet()
        intElements = dataAdapter.Fill(dsData, "MyTable")
        ' Runs the same query again as a forward-only reader. Its rows are consumed one per filled
        ' cell, in the order the loop below visits them.
        oleReader = cmdOleDbCommand.ExecuteReader()
        If intElements > 0 Then
            ' Rounds up to whole rows. For 7 items in 3 columns, Floor gives 2 and 7/2 = 3.5
            ' differs from 3, so there are 3 rows. For 6 items, 6/2 = 3 keeps 2 rows. For 2 items
            ' in 3 columns, Floor gives 0 and the Double division 2/0 yields Infinity, which
            ' differs from 3, so there is 1 row.
            intRows = Floor(intElements / intColumns)
            If intElements / intRows <> intColumns Then
                intRows += 1
            End If
        Else
            ' With no rows, the reader and connection are closed and no templates are loaded.
            oleReader.Close()
            conOleDb.Close()
            Return ""
        End If
        '--------------------   
        ' Load templates
        '--------------------   
        Dim xmlDoc As New XmlDocument
        ' With no resolver, the XmlDocument does not fetch external DTDs or entities while loading
        ' Views.xml.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(GetInstallPath() & "ListViews/Views.xml")
        '--------------------   
        ' Fill templates 
        '--------------------   
        xmlNodeView = xmlDoc.SelectSingleNode("views/view[@name = '" & strListType & "']")
        xmlNodeTableTop = xmlNodeView.SelectSingleNode("tableTop")
        xmlNodeTableRowStart = xmlNodeView.SelectSingleNode("tableRowStart")
        xmlNodeItemTemplate = xmlNodeView.SelectSingleNode("ItemTemplate")
        xmlNodeEmptyItemTemplate = xmlNodeView.SelectSingleNode("EmptyItemTemplate")
        xmlNodeSeperatorTemplate = xmlNodeView.SelectSingleNode("SeperatorTemplate")
        ' This template is optional and is checked for Nothing before use. The other nodes are
        ' used directly.
        xmlNodeFirstAndSecondSeperatorTemplate = xmlNodeView.SelectSingleNode("FirstAndSecondSeperatorTemplate")
        xmlNodeTableRowEnd = xmlNodeView.SelectSingleNode("tableRowEnd")
        xmlNodeTableBottom = xmlNodeView.SelectSingleNode("tableBottom")
        xmlNodeFocusClass = xmlNodeView.SelectSingleNode("itemFocusClass")
        xmlNodeNoFocusClass = xmlNodeView.SelectSingleNode("itemNoFocusClass")
        xmlNodeDormantClass = xmlNodeView.SelectSingleNode("itemDormantClass")
        xmlNodeTableNoFocusClass = xmlNodeView.SelectSingleNode("tableNoFocusClass")
        xmlNodeTableDormantClass = xmlNodeView.SelectSingleNode("tableDormantClass")
        xmlNodeOpenItemLink = xmlNodeView.SelectSingleNode("openItemLink")
        ' The table HTML is built in strFocusTableHtml, which is not a local of this function, in
        ' step with strFocusList. Cell N of the table and entry N of the list therefore describe
        ' the same row.
        strFocusTableHtml = ""
        strFocusTableHtml &= xmlNodeTableTop.InnerText
        intElement = 0
        ' Visits rows times columns cells. Cells past intElements get the empty template; for
        ' example, 7 items in 3 columns leave cells 8 and 9 empty.
        For intRow = 1 To intRows
            strFocusTableHtml &= xmlNodeTableRowStart.InnerText
            For intColumn = 1 To intColumns
                intElement += 1
                If intElement <= intElements Then
                    ' The reader advances only for real cells, so the Nth row feeds the Nth item.
                    oleReader.Read()
                    'Setting navigation-behavior for current movie :: up/down/left/right
                    Dim intNavigationUpId As Integer = intDefaultButtonUp
                    Dim intNavigationDownId As Integer = intDefaultButtonDown
                    Dim intNavigationLeftId As Integer = intDefaultButtonLeft
                    Dim intNavigationRightId As Integer = intDefaultButtonRight
                    If intRow <> 1 Then
                        ' Outside the first row, up points to the item one row above. For example,
                        ' with intOrdinaryItems = 2, 4 columns and element 6, up is 6 + 2 - 4 = 4.
                        intNavigationUpId = intElement + intOrdinaryItems - intColumns
                    End If
                    If intRow <> intRows Then
                        ' When no item sits directly below because the last row is partly filled,
                        ' down points to the last item. For example, with 7 items, 3 columns and
                        ' no ordinary items, element 5 gives 5 + 3 = 8 > 7, so down is 7.
                        If intElement + intColumns > intElements Then
                            intNavigationDownId = intElements + intOrdinaryItems
                        Else
                            intNavigationDownId = intElement + intOrdinaryItems + intColumns
                        End If
                    End If
                    ' Left keeps its default on the first element and in the first column.
                    ' Otherwise it points to the previous item.
                    If Not (intElement = 1 Or intColumn = 1) Then
                        intNavigationLeftId = intElement + intOrdinaryItems - 1
                    End If
                    ' Right keeps its default on the last element and in the last column.
                    ' Otherwise it points to the next item.
                    If Not (intElement = intElements Or intColumn = intColumns) Then
                        intNavigationRightId = intElement + intOrdinaryItems + 1
                    End If
                    Dim intId As Integer
                    ' All navigation IDs above and the item IDs passed to the templates add
                    ' intOrdinaryItems. intId, by contrast, is the database key of the row.
                    intId = CInt(oleReader.GetValue(0))
                    Dim strShortTitle As String
                    Dim strShortTitleEx As String
                    If Not oleReader.IsDBNull(1) Then
                        strShortTitle = oleReader.GetValue(1)
                        ' Genre names are looked up in the localization table before encoding.
                        If strViewMode = "Genres" Then
                            strShortTitle = LocalizationGenreString(strShortTitle)
                        End If
                        ' Spaces and hyphens become non-breaking so captions do not wrap. Markup
                        ' characters and double quotes are encoded so the caption stays text and
                        ' can sit inside an HTML attribute.
                        strShortTitleEx = Replace(Replace(Replace(Net.WebUtility.HtmlEncode(strShortTitle), " ", "&nbsp;"), "-", "&#8209;"), """", "&#34;")
                    Else
                        strShortTitle = ""
                        strShortTitleEx = ""
                    End If
                    Dim strCover As String
                    If Not oleReader.IsDBNull(2) Then
                        strCover = oleReader.GetString(2)
                    Else
                        strCover = ""
                    End If
                    Dim intCoverWidth As Integer
                    ' Width, height, offline number, rating and year are read as 32-bit integers
                    ' at fixed positions, which every listing query supplies either as columns or
                    ' as constants.
                    intCoverWidth = oleReader.GetInt32(3)
                    Dim intCoverHeight As Integer
                    intCoverHeight = oleReader.GetInt32(4)
                    Dim bolOnline As Boolean
                    bolOnline = False
                    ' The online flag is read only for titles. The other views select a constant 0
                    ' there.
                    If strViewMode = "Titles" Then
                        bolOnline = oleReader.GetBoolean(5)
                    End If
                    Dim intOfflineNumber As Integer
                    intOfflineNumber = oleReader.GetInt32(6)
                    Dim strTagline As String
                    strTagline = ""
                    ' The tagline is one of three localized texts: one for online titles, one for
                    ' offline number 0, or a prefix followed by the offline number.
                    If strViewMode = "Titles" Then
                        If bolOnline Then
                            strTagline = LocalizationString(10222)
                        Else
                            If intOfflineNumber = 0 Then
                                strTagline = LocalizationString(10273)
                            Else
                                strTagline = LocalizationString(10221) & " " & intOfflineNumber
                            End If
                        End If
                    End If
                    Dim intOrdinaryOnline As Integer
                    intOrdinaryOnline = 0
                    ' A 1 or 0 copy of the online flag is written into the JavaScript array.
                    If bolOnline = True Then
                        intOrdinaryOnline = 1
                    End If
                    If strViewMode = "Titles" Then
                        If bolOnline Then
                            Dim bolDisplayOnlineIcon As Boolean
                            bolDisplayOnlineIcon = True
                            ' The DisplayOnlineIcon setting counts as on when it is absent. Only
                            ' an explicit False switches online covers to the plain tmb thumbnail.
                            If Not GetConfiguration("DisplayOnlineIcon") Is Nothing Then
                                If CType(GetConfiguration("DisplayOnlineIcon"), Boolean) = False Then
                                    bolDisplayOnlineIcon = False
                                End If
                            End If
                            If bolDisplayOnlineIcon Then
                                ' Title covers are looked up in the Covers folder as a prefix plus
                                ' the stored cover value plus .jpg.
                                strCover = GetDatabasePath() & "Covers/onl" & strCover & ".jpg"
                            Else
                                strCover = GetDatabasePath() & "Covers/tmb" & strCover & ".jpg"
                            End If
                        Else
                            strCover = GetDatabasePath() & "Covers/tmb" & strCover & ".jpg"
                        End If

                    ElseIf strViewMode = "Actors" Or strViewMode = "Directors" Or strViewMode = "TopActors" Or strViewMode = "TopDirectors" Or strViewMode = "DirectorAndActors" Then
                        ' People images come from the Photos folder. For genres, years and
                        ' filters, strCover keeps the column value and gets no folder or
                        ' extension.
                        strCover = GetDatabasePath() & "Photos/" & strCover & ".jpg"
                    End If
                    Dim intRating As Integer
                    intRating = oleReader.GetInt32(7)
                    Dim strCharacter As String
                    If Not oleReader.IsDBNull(8) Then
                        ' Reads column 8, which the listing queries alias nvcTagLine, into
                        ' strCharacter.
                        strCharacter = oleReader.GetString(8)
                    Else
                        strCharacter = ""
                    End If
                    Dim intYear As Integer
                    intYear = oleReader.GetInt32(9)
                    Dim strCertificationName As String
                    If Not oleReader.IsDBNull(10) Then
                        ' The certification name is escaped here because it is placed between
                        ' quotes in the array literal below.
                        strCertificationName = EscapeJavaScript(oleReader.GetString(10))
                    Else
                        strCertificationName = ""
                    End If
                    Dim strFilterParam As String
                    If Not oleReader.IsDBNull(11) Then
                        ' Column 11, the character name in the per-title people views, becomes the
                        ' last argument of the item template.
                        strFilterParam = oleReader.GetString(11)
                    Else
                        strFilterParam = ""
                    End If
                    Dim intCoverBoxWidth As Integer
                    Dim intCoverBoxHeight As Integer
                    intCoverBoxWidth = 1
                    intCoverBoxHeight = 1
                    ' The cover is scaled to fit a 100 by 140 box with its aspect ratio kept. For
                    ' a 200 by 300 cover, 2 > 2.14 is false, so the width becomes 200 × 140/300 ≈
                    ' 93 and the height 140. For 300 by 200, 3 > 1.43, so the box is 100 by about
                    ' 67.
                    If File.Exists(strCover) = True Then
                        If intCoverWidth / 100 > intCoverHeight / 140 Then
                            intCoverBoxWidth = 100
                            intCoverBoxHeight = intCoverHeight * (100 / intCoverWidth)
                        Else
                            intCoverBoxWidth = intCoverWidth * (140 / intCoverHeight)
                            intCoverBoxHeight = 140
                        End If
                    Else
                        ' When no image file exists, a bundled default image is used, chosen by
                        ' view mode and the online-icon setting, and it always gets the full 100
                        ' by 140 box.
                        If strViewMode = "Titles" Then
                            If bolOnline Then
                                Dim bolDisplayOnlineIcon As Boolean
                                bolDisplayOnlineIcon = True
                                If Not GetConfiguration("DisplayOnlineIcon") Is Nothing Then
                                    If CType(GetConfiguration("DisplayOnlineIcon"), Boolean) = False Then
                                        bolDisplayOnlineIcon = False
                                    End If
                                End If
                                If bolDisplayOnlineIcon Then
                                    strCover = "Images/Movie.Icon.Default.Online.png"
                                Else
                                    strCover = "Images/Movie.Icon.Default.png"
                                End If
                            Else
                                strCover = "Images/Movie.Icon.Default.png"
                            End If
                        ElseIf strViewMode = "Actors" Or strViewMode = "Directors" Or strViewMode = "TopActors" Or strViewMode = "TopDirectors" Or strViewMode = "DirectorAndActors" Then
                            strCover = "Images/Actor.Icon.Default.png"
                        ElseIf (strViewMode = "Directors") Then
                            strCover = "Images/Actor.Icon.Default.png"
                        Else
                            ' Genres, years and filters fall through to clear.gif, because their
                            ' image paths never point to a file.
                            strCover = "Images/clear.gif"
                        End If
                        intCoverBoxWidth = 100
                        intCoverBoxHeight = 140
                    End If
                    Dim strItemHtml As String
                    ' The link template receives {0} item ID, {1} element index, {2} encoded
                    ' caption, {3} image path, {4} and {5} box size, {6} view mode and {7}
                    ' database ID.
                    strItemHtml = String.Format(xmlNodeOpenItemLink.InnerText, intElement + intOrdinaryItems, intElement, strShortTitleEx, strCover, intCoverBoxWidth, intCoverBoxHeight, strViewMode, intId)
                    Dim strItem As String
                    ' Each item is a JavaScript array literal, and its field order is positional.
                    ' The item HTML is escaped like the other strings between single quotes.
                    strItem = "new Array(" & intNavigationUpId & "," & intNavigationDownId & "," & intNavigationLeftId & "," & intNavigationRightId & ",'" & xmlNodeFocusClass.InnerText & "','" & xmlNodeNoFocusClass.InnerText & "','" & xmlNodeDormantClass.InnerText & "','" & xmlNodeTableDormantClass.InnerText & "','" & xmlNodeTableNoFocusClass.InnerText & "','','" & EscapeJavaScript(strItemHtml) & "','" & EscapeJavaScript(strShortTitle) & "','" & EscapeJavaScript(strCharacter) & "'," & intRating & "," & intYear & ",'" & strCertificationName & "','" & strTagline & "'," & intOrdinaryOnline & "," & intId & "," & intOfflineNumber & ")"
                    ' Items are joined with "|", and the trailing separator is stripped at the
                    ' return.
                    strFocusList = strFocusList & strItem & "|"
                    ' Separators go only between cells, never before the first column.
                    If intColumn <> 1 Then
                        strFocusTableHtml &= xmlNodeSeperatorTemplate.InnerText
                    End If
                    ' The cell template receives the same arguments as the link template, plus
                    ' {8}, the row number, and {9}, the column 11 value.
                    strFocusTableHtml &= String.Format(xmlNodeItemTemplate.InnerText, intElement + intOrdinaryItems, intElement, strShortTitleEx, strCover, intCoverBoxWidth, intCoverBoxHeight, strViewMode, intId, intRow, strFilterParam)
                Else
                    If intColumn <> 1 Then
                        strFocusTableHtml &= xmlNodeSeperatorTemplate.InnerText
                    End If
                    ' Padding cells use the empty template and add nothing to the focus list.
                    strFocusTableHtml &= xmlNodeEmptyItemTemplate.InnerText
                End If
            Next
            strFocusTableHtml &= xmlNodeTableRowEnd.InnerText
            ' After each row intElement equals the number of cells so far, so this holds only
            ' after the first row of a one-column grid, and only when the view defines the
            ' template.
            If intElement = 1 And Not xmlNodeFirstAndSecondSeperatorTemplate Is Nothing Then
                strFocusTableHtml &= xmlNodeFirstAndSecondSeperatorTemplate.InnerText
            End If
        Next
        strFocusTableHtml &= xmlNodeTableBottom.InnerText
        oleReader.Close()
        conOleDb.Close()
        ' Drops the final "|". At least one item exists on this path, so the length is at least 1.
        ' For example, "A|B|" becomes "A|B".
        Return Mid(strFocusList, 1, Len(strFocusList) - 1)
    End Function

End Class
