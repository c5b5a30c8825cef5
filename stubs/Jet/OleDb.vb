' Stand-in for the Jet database engine and its OLE DB interface (System.Data.OleDb), which Mono
' does not implement: the .mdb file named as Data Source is a SQLite database here, and the Jet SQL
' sent to it is rewritten by JetSql and run by SQLite through Mono.Data.Sqlite. Only the members
' that the program calls.
Imports System.Collections.Generic
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection

        Friend ReadOnly objSqlite As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim strFile As String = ""
            For Each strPart As String In connectionString.Split(";"c)
                Dim astrPair() As String = strPart.Split(New Char() {"="c}, 2)
                If astrPair.Length = 2 AndAlso astrPair(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then
                    ' SQLite opens the file itself, past MONO_IOMAP, so a Windows separator is
                    ' turned here.
                    strFile = astrPair(1).Trim().Replace("\"c, "/"c)
                End If
            Next
            ' Jet fails on a missing file instead of making an empty database, and lets one
            ' connection write while another reads, as SQLite does in WAL mode.
            objSqlite = New SqliteConnection("Data Source=" & strFile & ";FailIfMissing=True;Journal Mode=WAL")
        End Sub

        Public Sub Open()
            objSqlite.Open()
            KeepYesNo()
        End Sub

        ''' <summary>
        ''' Jet keeps True as -1 in a yes/no column whatever non-zero value is written: each BIT
        ''' column without them yet gets triggers that keep that rule.
        ''' </summary>
        Private Sub KeepYesNo()
            Dim lstTriggers As New List(Of String)
            Using cmd As SqliteCommand = objSqlite.CreateCommand()
                cmd.CommandText = "SELECT m.name, p.name FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table' AND upper(p.type) IN ('BIT', 'YESNO') " & _
                    "AND NOT EXISTS (SELECT * FROM sqlite_master WHERE type = 'trigger' AND name = 'yesno_' || m.name || '_' || p.name)"
                Using rdr As SqliteDataReader = cmd.ExecuteReader()
                    While rdr.Read()
                        Dim strTable As String = rdr.GetString(0)
                        Dim strColumn As String = rdr.GetString(1)
                        For Each strEvent As String In New String() {"INSERT", "UPDATE OF " & strColumn}
                            lstTriggers.Add("CREATE TRIGGER yesno_" & strTable & "_" & strColumn & If(strEvent = "INSERT", "", "_update") & " AFTER " & strEvent & " ON " & strTable & _
                                " WHEN NEW." & strColumn & " NOT IN (0, -1) BEGIN UPDATE " & strTable & " SET " & strColumn & " = -1 WHERE rowid = NEW.rowid; END")
                        Next
                    End While
                End Using
            End Using
            For Each strTrigger As String In lstTriggers
                Using cmd As SqliteCommand = objSqlite.CreateCommand()
                    cmd.CommandText = strTrigger
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Sub

        Public Sub Close()
            objSqlite.Close()
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Dim cmd As New OleDbCommand
            cmd.Connection = Me
            Return cmd
        End Function

    End Class

    Public Class OleDbCommand

        Public Property CommandText As String = ""
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        ''' <summary>
        ''' The SQLite command for CommandText, with the parameters bound to its ? in order, whatever
        ''' their names, as OLE DB binds them.
        ''' </summary>
        Friend Function ToSqlite() As SqliteCommand
            Dim cmd As SqliteCommand = Connection.objSqlite.CreateCommand()
            cmd.CommandText = JetSql.Translate(CommandText)
            For Each objParameter As OleDbParameter In Parameters
                Dim objValue As Object = objParameter.Value
                If objValue Is Nothing Then objValue = DBNull.Value
                If TypeOf objValue Is Boolean Then objValue = If(CBool(objValue), -1, 0)
                cmd.Parameters.Add(New SqliteParameter With {.Value = objValue})
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(ToSqlite().ExecuteReader())
        End Function

        ''' <summary>
        ''' The first column of the first row; Nothing when there is no row.
        ''' </summary>
        Public Function ExecuteScalar() As Object
            Dim objReader As OleDbDataReader = ExecuteReader()
            Try
                If objReader.Read() Then Return objReader.GetValue(0)
                Return Nothing
            Finally
                objReader.Close()
            End Try
        End Function

    End Class

    Public Class OleDbDataReader

        Private ReadOnly objReader As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            objReader = reader
        End Sub

        Public Function Read() As Boolean
            Return objReader.Read()
        End Function

        Public ReadOnly Property FieldCount As Integer
            Get
                Return objReader.FieldCount
            End Get
        End Property

        ''' <summary>
        ''' The value as Jet gives it: whole numbers as Integer where they fit, yes/no columns as
        ''' Boolean, date columns as Date.
        ''' </summary>
        Public Function GetValue(ByVal ordinal As Integer) As Object
            Dim objValue As Object = objReader.GetValue(ordinal)
            If TypeOf objValue Is Long AndAlso CLng(objValue) >= Integer.MinValue AndAlso CLng(objValue) <= Integer.MaxValue Then
                Return CInt(objValue)
            End If
            If TypeOf objValue Is String AndAlso objReader.GetDataTypeName(ordinal).ToUpperInvariant().StartsWith("DATE") Then
                Return DateTime.Parse(CStr(objValue), Globalization.CultureInfo.InvariantCulture)
            End If
            Return objValue
        End Function

        Public Function GetString(ByVal ordinal As Integer) As String
            Return CStr(GetValue(ordinal))
        End Function

        Public Function GetInt32(ByVal ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function

        ''' <summary>
        ''' Any value other than 0 is True, as in Jet.
        ''' </summary>
        Public Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function

        Public Function GetDateTime(ByVal ordinal As Integer) As DateTime
            Return Convert.ToDateTime(GetValue(ordinal), Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return objReader.IsDBNull(ordinal)
        End Function

        ''' <summary>
        ''' One row for each column, with its ColumnName and DataType.
        ''' </summary>
        Public Function GetSchemaTable() As DataTable
            Dim tblSchema As New DataTable("SchemaTable")
            tblSchema.Columns.Add("ColumnName", GetType(String))
            tblSchema.Columns.Add("DataType", GetType(Type))
            For intColumn As Integer = 0 To objReader.FieldCount - 1
                Dim objType As Type = objReader.GetFieldType(intColumn)
                If objType Is GetType(Long) Then objType = GetType(Integer)
                tblSchema.Rows.Add(objReader.GetName(intColumn), objType)
            Next
            Return tblSchema
        End Function

        Public Sub Close()
            objReader.Close()
        End Sub

    End Class

    Public Class OleDbDataAdapter

        Private ReadOnly objCommand As OleDbCommand

        Public Sub New(ByVal selectCommand As OleDbCommand)
            objCommand = selectCommand
        End Sub

        ''' <summary>
        ''' Loads the rows into the named table of the DataSet and returns their count.
        ''' </summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Using cmd As SqliteCommand = objCommand.ToSqlite()
                Return New SqliteDataAdapter(cmd).Fill(dataSet, srcTable)
            End Using
        End Function

    End Class

    Public Enum OleDbType
        VarWChar = 202
    End Enum

    Public Class OleDbParameter

        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

    End Class

    Public Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)

        Public Overloads Function Add(ByVal value As OleDbParameter) As OleDbParameter
            MyBase.Add(value)
            Return value
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal oleDbType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, Nothing))
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

    End Class

End Namespace
