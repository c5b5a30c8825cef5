' Bundles one title update's inputs with its progress text and finished and failed flags in one
' object.
Option Explicit On
Imports System.Security.Cryptography

Partial Public Class collection

    Partial Private Class UpdateTitleThreadArguments
        ''' <summary>
        ''' Both flags start False, so a new instance reports neither finished nor failed.
        ''' </summary>
        Public bolFinished As Boolean = False
        Public bolFailed As Boolean = False
        Public strProcessDescription As String = ""
        Public objDataProvider As Object
        Public strIdentifier As String
        Public intTitleId As Integer
    End Class

End Class
