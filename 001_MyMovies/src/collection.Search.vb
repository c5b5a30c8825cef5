' Searches a Jet database for titles, actors or directors matching a text and turns up to 50 hits
' into a keyboard-navigable list for a script-driven page. GetFocusSearchTable gets the row count
' from GetSearchCollectionItems, runs the query for the chosen mode and, for each row, appends a
' JavaScript array literal to a "|"-separated string and a table row to strFocusTableHtml. The
' string is returned, while the HTML is left in that class field rather than returned.
' ConvertDataReaderToDataSet copies a reader's columns and remaining rows into a one-table
' DataSet.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Management

Partial Public Class collection

    ''' <summary>
    ''' strSearchMode must be exactly "Titles", "Actors" or "Directors"; any other value runs no
    ''' query, returns "" and leaves strFocusTableHtml as it was. bolRestricted only affects the
    ''' certification cap, which only the "Titles" query uses.
    ''' </summary>
    Function GetFocusSearchTable(ByVal strSearchMode As String, ByVal strSearchString As String, Optional ByVal bolRestricted As Boolean = True) As String

        Dim OleDbCnRS As OleDbConnection
        Dim OleDBCmdRS As OleDbCommand
        Dim strFocusList As String
        Dim intMaxRestriction As Integer
        Dim intCollectionCount As Integer
        Dim intCollectionOffset As Integer

        ' Row i is given the element id "item" & (i + 1), so the first row is item2; the neighbour
        ' numbers below point at these ids.
        intCollectionOffset = 1

        strFocusList = ""

        If bolRestricted Then
            ' The returned restriction is converted with CInt. Unrestricted searches use a fixed
            ' cap of 10 instead, compared against tblCertifications.intSort.
            intMaxRestriction = CInt(GetMaxRestriction)
        Else
            intMaxRestriction = 10
        End If

        ' The loops run this many times regardless of how many rows the reader has. This value
        ' also decides which row gets RightNum = -1.
        intCollectionCount = GetSearchCollectionItems(strSearchMode, strSearchString, bolRestricted)


        ' The path is joined directly to the file name, so GetDatabasePath must return a path
        ' ending in a separator.
        OleDbCnRS = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        OleDbCnRS.Open()

        OleDBCmdRS = OleDbCnRS.CreateCommand()

        Dim i As Integer
        Dim ORS As OleDbDataReader
        Dim UpNum, RightNum, DownNum, LeftNum As Integer
        Dim tempScript As String
        Dim strTitle As String
        Dim intItemId As Integer

        Select Case strSearchMode
            Case "Titles"
                ' The cap is concatenated into the SQL as an integer, while the search text goes
                ' through six positional ? markers. Matches whose local title starts with the text
                ' rank 1. Failing that, a prefix match on the original title ranks 1, and
                ' everything else ranks 0. For "Star", "Star Trek" sorts ahead of "Lone Star", and
                ' ties sort by local title.
                OleDBCmdRS.CommandText = "SELECT TOP 50 tblTitles.intId, tblTitles.nvcLocalTitle FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND (tblTitles.nvcLocalTitle LIKE '%' & ? & '%' OR tblTitles.nvcOriginalTitle LIKE '%' & ? & '%') ORDER BY IIF(LEFT(tblTitles.nvcLocalTitle, LEN(?)) = ?,1, IIF(LEFT(tblTitles.nvcOriginalTitle, LEN(?)) = ?,1,0)) DESC, tblTitles.nvcLocalTitle;"
                ' OLE DB binds ? markers by position, not name, so there must be exactly one
                ' AddWithValue per marker in the same order.
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)


                ' Cleared so a previous search's rows never carry over into this one.
                strFocusTableHtml = ""

                strFocusTableHtml = strFocusTableHtml & "<table id=""listTable"" border=""0"" cellpadding=""0"" cellspacing=""3"" Class=""btnButtonTable_dormant"">"

                ORS = OleDBCmdRS.ExecuteReader

                ' Read() is called without checking its result, so intCollectionCount must not
                ' exceed the rows this query returns, which is at most 50.
                For i = 1 To intCollectionCount
                    ORS.Read()


                    UpNum = 0
                    RightNum = 0
                    DownNum = 0
                    LeftNum = 0


                    ' For a 3-row result, the Up/Right pairs are (-1,3), (2,4) and (3,-1). Each
                    ' number is the item id of the previous or next row, and -1 marks the end of
                    ' the list.
                    If i = 1 Then
                        UpNum = -1
                    Else
                        UpNum = i + intCollectionOffset - 1
                    End If

                    If i = intCollectionCount Then
                        RightNum = -1
                    Else
                        RightNum = i + intCollectionOffset + 1
                    End If

                    ' Down and Left are the same for every row.
                    DownNum = 1
                    LeftNum = -1


                    ' Column 0 is the record id that the generated openElement call receives.
                    intItemId = CInt(ORS.GetValue(0))


                    ' A null name becomes an empty string, so the script entry and the table cell
                    ' are still produced.
                    If Not ORS.IsDBNull(1) Then
                        strTitle = CStr(ORS.GetValue(1))
                    Else
                        strTitle = ""
                    End If

                    ' The title is placed inside single quotes in the literal, which is why it is
                    ' passed through EscapeJavaScript. The CSS class names and trailing fields are
                    ' the same for every row.
                    tempScript = "new Array(" & UpNum & "," & RightNum & "," & DownNum & "," & LeftNum & ",'listButton_focus','listButton_nofocus','listButton_dormant','btnButtonTable_dormant','btnButtonTable_nofocus','','openElement(" & intItemId & ")','" & EscapeJavaScript(strTitle) & "','',0,0,'')"
                    strFocusList = strFocusList & tempScript & "|"


                    ' The name is encoded first, so markup in it stays text; non-breaking spaces and
                    ' non-breaking hyphens keep each name on one line.
                    strFocusTableHtml = strFocusTableHtml & _
                    "<tr><td class=""listButtonText_nofocus"" onmouseover=""useMouse(this)"" onmousedown=""btnHiLite(this.children(0),'listButton_pressed')"" onmouseup=""btnHiLite(this.children(0),'listButton_focus')"" onclick=""DoNavigation()"">" & _
                    Replace(Replace(Net.WebUtility.HtmlEncode(strTitle), " ", "&nbsp;"), "-", "&#8209;") & _
                    "<span class=""listButton_dormant"" id=""item" & CStr(i + intCollectionOffset) & """></span></td></tr>"

                Next
                ' The reader is closed here so the connection can be closed after the Select.
                ORS.Close()

                strFocusTableHtml = strFocusTableHtml & "</table>"

            Case "Actors"

                ' Three positional markers: the LIKE pattern, then the two in the prefix test.
                ' Names starting with the text sort first, then alphabetically.
                OleDBCmdRS.CommandText = "SELECT TOP 50 intId, nvcName FROM tblActors WHERE nvcName LIKE '%' & ? & '%' ORDER BY IIF(LEFT(tblActors.nvcName, LEN(?)) = ?,1, 0) DESC, nvcName;"
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)

                strFocusTableHtml = ""

                strFocusTableHtml = strFocusTableHtml & "<table id=""listTable"" border=""0"" cellpadding=""0"" cellspacing=""3"" Class=""btnButtonTable_dormant"">"

                ORS = OleDBCmdRS.ExecuteReader

                For i = 1 To intCollectionCount
                    ' Same unchecked Read as the Titles loop, so the count must not exceed the
                    ' rows this query returns.
                    ORS.Read()


                    UpNum = 0
                    RightNum = 0
                    DownNum = 0
                    LeftNum = 0


                    If i = 1 Then
                        UpNum = -1
                    Else
                        UpNum = i + intCollectionOffset - 1
                    End If

                    If i = intCollectionCount Then
                        RightNum = -1
                    Else
                        RightNum = i + intCollectionOffset + 1
                    End If

                    DownNum = 1
                    LeftNum = -1


                    ' The id feeds openElement exactly as in the Titles branch; only the source
                    ' table differs.
                    intItemId = CInt(ORS.GetValue(0))


                    If Not ORS.IsDBNull(1) Then
                        strTitle = CStr(ORS.GetValue(1))
                    Else
                        strTitle = ""
                    End If

                    tempScript = "new Array(" & UpNum & "," & RightNum & "," & DownNum & "," & LeftNum & ",'listButton_focus','listButton_nofocus','listButton_dormant','btnButtonTable_dormant','btnButtonTable_nofocus','','openElement(" & intItemId & ")','" & EscapeJavaScript(strTitle) & "','',0,0,'')"
                    strFocusList = strFocusList & tempScript & "|"


                    strFocusTableHtml = strFocusTableHtml & _
                    "<tr><td class=""listButtonText_nofocus"" onmouseover=""useMouse(this)"" onmousedown=""btnHiLite(this.children(0),'listButton_pressed')"" onmouseup=""btnHiLite(this.children(0),'listButton_focus')"" onclick=""DoNavigation()"">" & _
                    Replace(Replace(Net.WebUtility.HtmlEncode(strTitle), " ", "&nbsp;"), "-", "&#8209;") & _
                    "<span class=""listButton_dormant"" id=""item" & CStr(i + intCollectionOffset) & """></span></td></tr>"

                Next
                ORS.Close()

                strFocusTableHtml = strFocusTableHtml & "</table>"

            Case "Directors"

                ' Same shape as the actor query but reads tblDirectors. Neither name query applies
                ' the certification cap.
                OleDBCmdRS.CommandText = "SELECT TOP 50 intId, nvcName FROM tblDirectors WHERE nvcName LIKE '%' & ? & '%' ORDER BY IIF(LEFT(tblDirectors.nvcName, LEN(?)) = ?,1, 0) DESC, nvcName;"
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)
                OleDBCmdRS.Parameters.AddWithValue("?", strSearchString)


                strFocusTableHtml = ""

                strFocusTableHtml = strFocusTableHtml & "<table id=""listTable"" border=""0"" cellpadding=""0"" cellspacing=""3"" Class=""btnButtonTable_dormant"">"

                ORS = OleDBCmdRS.ExecuteReader

                For i = 1 To intCollectionCount
                    ORS.Read()


                    UpNum = 0
                    RightNum = 0
                    DownNum = 0
                    LeftNum = 0


                    If i = 1 Then
                        UpNum = -1
                    Else
                        UpNum = i + intCollectionOffset - 1
                    End If

                    If i = intCollectionCount Then
                        RightNum = -1
                    Else
                        RightNum = i + intCollectionOffset + 1
                    End If

                    DownNum = 1
                    LeftNum = -1


                    intItemId = CInt(ORS.GetValue(0))


                    If Not ORS.IsDBNull(1) Then
                        strTitle = CStr(ORS.GetValue(1))
                    Else
                        strTitle = ""
                    End If

                    tempScript = "new Array(" & UpNum & "," & RightNum & "," & DownNum & "," & LeftNum & ",'listButton_focus','listButton_nofocus','listButton_dormant','btnButtonTable_dormant','btnButtonTable_nofocus','','openElement(" & intItemId & ")','" & EscapeJavaScript(strTitle) & "','',0,0,'')"
                    strFocusList = strFocusList & tempScript & "|"


                    strFocusTableHtml = strFocusTableHtml & _
                    "<tr><td class=""listButtonText_nofocus"" onmouseover=""useMouse(this)"" onmousedown=""btnHiLite(this.children(0),'listButton_pressed')"" onmouseup=""btnHiLite(this.children(0),'listButton_focus')"" onclick=""DoNavigation()"">" & _
                    Replace(Replace(Net.WebUtility.HtmlEncode(strTitle), " ", "&nbsp;"), "-", "&#8209;") & _
                    "<span class=""listButton_dormant"" id=""item" & CStr(i + intCollectionOffset) & """></span></td></tr>"


                Next
                ORS.Close()

                strFocusTableHtml = strFocusTableHtml & "</table>"

        End Select

        ' Reached after whichever branch ran, or directly when the mode matched no case.
        OleDbCnRS.Close()

        ' Drops the trailing "|" separator. With zero matches or an unmatched search mode the list
        ' is empty.
        If strFocusList = "" Then Return ""
        ' Mid is 1-based. For "a|b|" (length 4), Mid(s, 1, 3) gives "a|b".
        Return Mid(strFocusList, 1, Len(strFocusList) - 1)

    End Function

    ''' <summary>
    ''' Builds one DataTable whose columns come from the reader's schema, then copies every row not
    ''' yet read. Rows consumed before the call are not included, and the reader is left open for
    ''' the caller.
    ''' </summary>
    Function ConvertDataReaderToDataSet(ByVal reader As OleDbDataReader) As DataSet
        Dim dataSet As New DataSet()
        Dim schemaTable As DataTable = reader.GetSchemaTable()
        Dim dataTable As New DataTable()
        ' Each schema row describes one result column, in ordinal order. That order is what lets
        ' row values be assigned by index below.
        For i As Integer = 0 To schemaTable.Rows.Count - 1
            Dim dataRow As DataRow = schemaTable.Rows(i)

            'name of column
            Dim columnName As String = CStr(dataRow("ColumnName"))
            ' The schema's DataType entry holds a System.Type, so the new column gets the source
            ' column's type.
            Dim column As New DataColumn(columnName, DirectCast(dataRow("DataType"), Type))

            dataTable.Columns.Add(column)
        Next
        dataSet.Tables.Add(dataTable)

        While reader.Read()
            Dim dataRow As DataRow = dataTable.NewRow()
            For i As Integer = 0 To reader.FieldCount - 1
                ' Database nulls arrive from GetValue as DBNull.Value and are stored as such.
                dataRow(i) = reader.GetValue(i)
            Next
            dataTable.Rows.Add(dataRow)
        End While
        ' The single table is Tables(0) of the returned DataSet.
        Return dataSet
    End Function
End Class
