Option Compare Text

Imports System.IO

Friend Module SystemHelper
#Region "Thread Execution State functions"
    Friend Const SystemRequiredFlag As Integer = &H1
    Friend Const DisplayRequiredFlag As Integer = &H2
    Friend Const ContinuousFlag As Integer = &H80000000

    Private Declare Auto Function SetThreadExecutionStateNative Lib "kernel32.dll" Alias "SetThreadExecutionState" (ByVal esFlags As Integer) As Integer

    ''' <summary>
    ''' Keeps the machine and the display awake while feeds are read; where there is no kernel32
    ''' (Mono on Linux) there is nothing to keep awake.
    ''' </summary>
    Friend Function SetThreadExecutionState(ByVal esFlags As Integer) As Integer
        Try
            Return SetThreadExecutionStateNative(esFlags)
        Catch ex As DllNotFoundException
            Return 0
        Catch ex As EntryPointNotFoundException
            Return 0
        End Try
    End Function
#End Region

    Private mstrDataDirectory As String = ""

    Friend Function GetDataDirectory() As String
        If mstrDataDirectory = "" Then
            mstrDataDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & ""
            If Not Directory.Exists(mstrDataDirectory) Then
                Directory.CreateDirectory(mstrDataDirectory)
            End If
            mstrDataDirectory &= ""
            If Not Directory.Exists(mstrDataDirectory) Then
                Directory.CreateDirectory(mstrDataDirectory)
            End If
            mstrDataDirectory &= ""
        End If
        Return mstrDataDirectory & ""
    End Function

    ''' <summary>
    ''' Lays out a dialog from intTop down: each field under its label text (the fields come as
    ''' text, control, text, control...), then OK and Cancel, which Enter and Esc press.
    ''' </summary>
    Friend Sub LayoutDialog(ByVal frmDialog As Form, ByVal intTop As Integer, ByVal btnOK As Button, ByVal btnCancel As Button, ByVal ParamArray aoFields() As Object)
        For intField As Integer = 0 To aoFields.Length - 1 Step 2
            frmDialog.Controls.Add(New Label With {.Text = CStr(aoFields(intField)), .Location = New Point(8, intTop + 3), .Size = New Size(140, 16)})
            Dim ctlField As Control = CType(aoFields(intField + 1), Control)
            ctlField.Location = New Point(150, intTop)
            ctlField.Size = New Size(200, 20)
            frmDialog.Controls.Add(ctlField)
            intTop += 28
        Next
        btnOK.Location = New Point(194, intTop + 8)
        btnCancel.Location = New Point(276, intTop + 8)
        frmDialog.Controls.Add(btnOK)
        frmDialog.Controls.Add(btnCancel)
        frmDialog.AcceptButton = btnOK
        frmDialog.CancelButton = btnCancel
    End Sub

    Friend Function FormatTimestamp(ByRef dtValue As Date) As String
        Return Format(dtValue, "")
    End Function

    Friend Function FormatLogTime(ByRef dtValue As Date) As String
        Return Format(dtValue, "")
    End Function
End Module
