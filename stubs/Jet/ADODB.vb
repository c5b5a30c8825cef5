' Stand-in for the Jet database engine's ADO interface (ADODB.Connection and ADODB.Recordset),
' which has no COM here: CreateObject("ADODB.Connection") makes these classes by their full names.
' The work goes to the OLE DB stand-in beside this file, so to SQLite. Only the members that the
' program calls.
Imports System.Collections.Generic

Namespace Global.ADODB

    Public Class Connection

        Friend objConnection As System.Data.OleDb.OleDbConnection

        Public Sub Open(ByVal ConnectionString As String)
            objConnection = New System.Data.OleDb.OleDbConnection(ConnectionString)
            objConnection.Open()
        End Sub

        Public Function Execute(ByVal CommandText As String) As Object
            Dim cmd As System.Data.OleDb.OleDbCommand = objConnection.CreateCommand()
            cmd.CommandText = CommandText
            cmd.ExecuteNonQuery()
            Return Nothing
        End Function

        Public Sub Close()
            objConnection.Close()
        End Sub

    End Class

    ''' <summary>
    ''' Holds its rows once opened, so nothing stays locked while the database is written.
    ''' </summary>
    Public Class Recordset

        Private lstNames As New List(Of String)
        Private lstRows As New List(Of Object())
        Private intPosition As Integer = 0

        Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Object)
            Dim cmd As System.Data.OleDb.OleDbCommand = CType(ActiveConnection, Connection).objConnection.CreateCommand()
            cmd.CommandText = CStr(Source)
            Dim objReader As System.Data.OleDb.OleDbDataReader = cmd.ExecuteReader()
            Try
                lstNames.Clear()
                lstRows.Clear()
                intPosition = 0
                For Each objRow As DataRow In objReader.GetSchemaTable().Rows
                    lstNames.Add(CStr(objRow("ColumnName")))
                Next
                While objReader.Read()
                    Dim aobjValues(objReader.FieldCount - 1) As Object
                    For intColumn As Integer = 0 To objReader.FieldCount - 1
                        aobjValues(intColumn) = objReader.GetValue(intColumn)
                    Next
                    lstRows.Add(aobjValues)
                End While
            Finally
                objReader.Close()
            End Try
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return intPosition >= lstRows.Count
            End Get
        End Property

        ''' <summary>
        ''' The field of the current row by its name, without regard to case.
        ''' </summary>
        Public ReadOnly Property Fields(ByVal Index As String) As Field
            Get
                Dim intColumn As Integer = lstNames.FindIndex(Function(s) String.Equals(s, Index, StringComparison.OrdinalIgnoreCase))
                Return New Field(lstRows(intPosition)(intColumn))
            End Get
        End Property

        Public Sub Close()
            lstRows.Clear()
        End Sub

    End Class

    Public Class Field

        Public ReadOnly Value As Object

        Friend Sub New(ByVal objValue As Object)
            Value = objValue
        End Sub

    End Class

End Namespace
