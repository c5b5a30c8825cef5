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

    Friend Function FormatTimestamp(ByRef dtValue As Date) As String
        Return Format(dtValue, "")
    End Function

    Friend Function FormatLogTime(ByRef dtValue As Date) As String
        Return Format(dtValue, "")
    End Function
End Module
