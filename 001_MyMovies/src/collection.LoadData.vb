' Bundles a title lookup's inputs and result: Start asks the data provider for the identifier's
' title and keeps the returned XML.
Partial Public Class collection

#Region "Private classes"
    Private Class LoadDataThreadArguments
        ''' <summary>
        ''' Declared without a type, so the RetrieveTitle call in Start binds late, at run time.
        ''' </summary>
        Public objDataProvider
        Public strIdentifier As String
        Public xmlDocument As New Xml.XmlDocument

        Public Sub Start()
            Me.xmlDocument = Me.objDataProvider.RetrieveTitle(Me.strIdentifier)
        End Sub

    End Class
#End Region

End Class
