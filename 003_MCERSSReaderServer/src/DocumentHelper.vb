' LoadReport reads a feed into a ReportData, with external DTDs and entities left unresolved. It
' takes the root element as "rss" or, failing that, "rdf:RDF", and collects items from its
' "channel". When that yields none, it collects from the root itself, where RSS 1.0 feeds keep
' their items. Any error ends the load with Nothing rather than a partial report. NormalizeText
' turns a few upper-case tags into line breaks or quotes, then trims.
Imports System.Xml

Partial Friend Module DocumentHelper
    Private moFetcher As New WebFetcher
    Friend Function LoadReport(ByRef strFeed As String) As ReportData
        Dim oDoc As XmlDocument = New XmlDocument
        Dim oChannel As XmlElement
        Dim oItem As XmlElement
        LoadReport = New ReportData
        On Error GoTo ErrorHandler
        ' With no resolver, Load fetches no external DTD or entity that the feed refers to.
        oDoc.XmlResolver = Nothing
        oDoc.Load(strFeed)
        oItem = oDoc.Item("rss")
        If IsNothing(oItem) Then
            oItem = oDoc.Item("rdf:RDF")
            If IsNothing(oItem) Then
                oItem = oDoc.Item("rss")
            End If
        End If
        If Not IsNothing(oItem) Then
            oChannel = oItem.Item("channel")
            AddChannelItems(LoadReport, oChannel)
            If LoadReport.ItemCount() = 0 Then
                AddChannelItems(LoadReport, oItem)
            End If
        End If
        Exit Function
ErrorHandler:
        ' Callers test for Nothing; ProcessItems then keeps the feed's stored items and skips
        ' moving its StartDate.
        Return Nothing
    End Function
    Friend Sub NormalizeText(ByRef strInput As String)
        strInput = strInput.Replace("<BR>", vbCrLf)
        strInput = strInput.Replace("<BR/>", vbCrLf)
        strInput = strInput.Replace("<P>", vbCrLf)
        strInput = strInput.Replace("</P>", vbCrLf)
        strInput = strInput.Replace("<QUOTE>", """")
        strInput = strInput.Replace("</QUOTE>", """")
        strInput = strInput.Trim
    End Sub
End Module
