' Stand-in for the Jet database engine (Microsoft.Jet.OLEDB.4.0), which does not exist here: the
' Jet SQL that the program sends is rewritten into SQLite's, and SQLite (Mono.Data.Sqlite) runs it.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Friend Module JetSql

        ''' <summary>
        ''' Rewrites one Jet statement for SQLite. String literals are set aside first, so nothing
        ''' inside them is touched.
        ''' </summary>
        Public Function Translate(ByVal strJet As String) As String
            Dim lstLiterals As New List(Of String)
            Dim strSql As String = Regex.Replace(strJet.Trim().TrimEnd(";"c), "'(?:[^']|'')*'|""(?:[^""]|"""")*""", _
                Function(m As Match)
                    lstLiterals.Add(m.Value)
                    Return ChrW(1) & (lstLiterals.Count - 1) & ChrW(1)
                End Function)

            ' Date literals #yyyy-MM-dd# become text, as SQLite stores dates.
            strSql = Regex.Replace(strSql, "#([^#]+)#", _
                Function(m As Match) "'" & DateTime.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd") & "'")
            ' Jet's True is -1.
            strSql = Regex.Replace(strSql, "\bTrue\b", "-1", RegexOptions.IgnoreCase)
            strSql = Regex.Replace(strSql, "\bFalse\b", "0", RegexOptions.IgnoreCase)
            strSql = strSql.Replace("&", "||")
            strSql = Regex.Replace(strSql, "\bLEN\s*\(", "length(", RegexOptions.IgnoreCase)
            ' LEFT(a, n) becomes substr(a, 1, n), compared without regard to case as Jet compares text.
            Dim objLeft As New Regex("\bLEFT\s*\(\s*([^,()]+?)\s*,", RegexOptions.IgnoreCase)
            Dim objMatch As Match = objLeft.Match(strSql)
            While objMatch.Success
                Dim intEnd As Integer = ClosingParenthesis(strSql, objMatch.Index + objMatch.Length)
                strSql = strSql.Substring(0, objMatch.Index) & "substr(" & objMatch.Groups(1).Value & ", 1," & _
                    strSql.Substring(objMatch.Index + objMatch.Length, intEnd - objMatch.Index - objMatch.Length) & ") COLLATE NOCASE" & strSql.Substring(intEnd + 1)
                objMatch = objLeft.Match(strSql)
            End While
            If Regex.IsMatch(strSql, "^(CREATE|ALTER)\b", RegexOptions.IgnoreCase) Then
                strSql = Regex.Replace(strSql, "\bCOUNTER(\s+CONSTRAINT\s+\w+\s+PRIMARY\s+KEY)?", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
                strSql = Regex.Replace(strSql, "\bTEXT\s*\(\s*\d+\s*\)|\bMEMO\b", "TEXT COLLATE NOCASE", RegexOptions.IgnoreCase)
                strSql = Regex.Replace(strSql, "\bNUMBER\b", "INTEGER", RegexOptions.IgnoreCase)
            End If
            strSql = MoveTop(strSql)
            strSql = UnwrapUnion(strSql)

            Return Regex.Replace(strSql, ChrW(1) & "(\d+)" & ChrW(1), Function(m As Match) lstLiterals(CInt(m.Groups(1).Value)))
        End Function

        ''' <summary>
        ''' SELECT TOP n … becomes SELECT … LIMIT n, the LIMIT closing the same (sub)query.
        ''' </summary>
        Private Function MoveTop(ByVal strSql As String) As String
            Dim objTop As New Regex("\bSELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            Dim m As Match = objTop.Match(strSql)
            While m.Success
                Dim intEnd As Integer = ClosingParenthesis(strSql, m.Index + m.Length)
                strSql = strSql.Substring(0, m.Index) & "SELECT " & m.Groups(1).Value & _
                    strSql.Substring(m.Index + m.Length, intEnd - m.Index - m.Length) & " LIMIT " & m.Groups(2).Value & _
                    strSql.Substring(intEnd)
                m = objTop.Match(strSql)
            End While
            Return strSql
        End Function

        ''' <summary>
        ''' (SELECT …) UNION ALL (SELECT …): SQLite takes no parenthesised parts, but takes each
        ''' part as a subquery.
        ''' </summary>
        Private Function UnwrapUnion(ByVal strSql As String) As String
            If Not strSql.StartsWith("(") Then Return strSql
            Dim strResult As String = ""
            Dim intPos As Integer = 0
            While intPos < strSql.Length
                If strSql(intPos) = "("c Then
                    Dim intEnd As Integer = ClosingParenthesis(strSql, intPos + 1)
                    strResult &= "SELECT * FROM " & strSql.Substring(intPos, intEnd - intPos + 1)
                    intPos = intEnd + 1
                Else
                    strResult &= strSql(intPos)
                    intPos += 1
                End If
            End While
            Return strResult
        End Function

        ''' <summary>
        ''' The position of the parenthesis that closes the level at intStart, or the end.
        ''' </summary>
        Private Function ClosingParenthesis(ByVal strSql As String, ByVal intStart As Integer) As Integer
            Dim intDepth As Integer = 0
            For intPos As Integer = intStart To strSql.Length - 1
                If strSql(intPos) = "("c Then
                    intDepth += 1
                ElseIf strSql(intPos) = ")"c Then
                    If intDepth = 0 Then Return intPos
                    intDepth -= 1
                End If
            Next
            Return strSql.Length
        End Function

    End Module

End Namespace
