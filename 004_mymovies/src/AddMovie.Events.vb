' Handles events for the add-movie form: it copies search text and a cover image back from an
' import dialog, reloads details when a result is picked, and starts a search when Enter is
' pressed in the search box. Helper functions read and write XML attributes, and one of them reads
' the D-Tools value from the application's config file. SetAmountReached updates a stored
' milestone count in the Jet database from the number of titles.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Xml
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

#Region "Subs"
    Private Sub btnImportCover_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImportCover.Click

        Dim frmImportCover As New ImportCover
        Dim ctrl As Control

        ' Only an OK result copies anything; the dialog's search text is taken only if its
        ' txtSearch box is non-empty.
        If frmImportCover.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            For Each ctrl In frmImportCover.Controls
                If TypeOf ctrl Is TextBox And ctrl.Name = "txtSearch" And Not ctrl.Text = "" Then
                    txtSearch.Text = ctrl.Text
                End If
            Next
            If Not frmImportCover.picCover.Image Is Nothing Then
                picCover.Image = frmImportCover.picCover.Image
                ' Clears the file name, so the dialog only points at a previously chosen cover
                ' file if one is picked again.
                OpenCoverFile.FileName = ""
            End If

        End If

    End Sub

    Private Function GetDaemonInstallPath() As String

        Dim oDoc As New XmlDocument()
        oDoc.Load(GetInstallPath() & "mymovies.exe.config")

        Dim oNode As XmlNode
        oNode = oDoc.SelectSingleNode("configuration/appSettings/add[@key = 'D-Tools']")

        ' Returns Nothing when no D-Tools entry exists, but an empty string when the entry has no
        ' value attribute.
        If Not oNode Is Nothing Then
            Return GetNodeAttribute(oNode, "value", "")
        Else
            Return Nothing
        End If


    End Function

    Public Function GetNodeAttribute(ByVal Node As XmlNode, ByVal AttributeName As String, ByVal DefaultValue As String) As String

        If Not Node Is Nothing Then
            Dim oAttr As XmlAttribute = Node.Attributes.GetNamedItem(AttributeName)
            If oAttr Is Nothing Then
                Return DefaultValue
            End If
            Return oAttr.Value
        Else
            Return DefaultValue
        End If

    End Function

    Private Function SetNodeAttribute(ByRef Node As XmlNode, ByVal AttributeName As String, ByVal Value As String) As Boolean

        If Not Node Is Nothing Then
            Dim oAttr As XmlAttribute = Node.OwnerDocument.CreateAttribute(AttributeName)
            oAttr.Value = Value
            ' SetNamedItem replaces any existing attribute with the same name instead of adding a
            ' duplicate.
            Node.Attributes.SetNamedItem(oAttr)
            Return True
        End If

        ' False tells the caller that nothing was written because the node was Nothing.
        Return False

    End Function

    Private Sub lstResults_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstResults.SelectedIndexChanged
        LoadData()
    End Sub

    Private Sub txtSearch_KeyPressed(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSearch.KeyPress
        ' Chr(13) is the Enter key; the search handler is called directly, with no sender or event
        ' arguments.
        If e.KeyChar = Chr(13) Then
            btnSearch_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub SetAmountReached()

        Dim dbConnection As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        Dim dbCommand As OleDbCommand = dbConnection.CreateCommand()
        dbConnection.Open()
        dbCommand = dbConnection.CreateCommand()
        dbCommand.CommandText = "SELECT intAmountReached FROM tblDatabase"
        Dim dbReader As OleDbDataReader = dbCommand.ExecuteReader()

        If dbReader.Read Then
            Dim intAmountReached As Integer = 0
            intAmountReached = dbReader.GetValue(0)
            dbReader.Close()
            dbCommand = dbConnection.CreateCommand()
            dbCommand.CommandText = "SELECT Count(intId) FROM tblTitles"
            dbReader = dbCommand.ExecuteReader()
            If dbReader.Read Then
                Dim intAmount As Integer = dbReader.GetInt32(0)
                dbReader.Close()
                ' An update happens only once at least 25 more titles exist; with 50 reached and
                ' 80 titles, 80 > 74, so the loop writes 25, 50 and then 75, and 75 is the value
                ' stored.
                If intAmount > (intAmountReached + 24) Then
                    For n As Integer = 25 To intAmount Step 25
                        dbCommand = dbConnection.CreateCommand()
                        dbCommand.CommandText = "UPDATE tblDatabase SET intAmountReached = " & n
                        dbCommand.ExecuteNonQuery()
                    Next n
                End If
            Else
                dbReader.Close()
            End If
        Else
            dbReader.Close()
        End If

        dbConnection.Close()

    End Sub

#End Region

#Region "Exit"
    Private Sub mitExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitExit.Click
        Me.Close()
    End Sub
#End Region

End Class
