Imports System.Xml

Partial Friend Module DocumentHelper
    ''' <summary>
    ''' Adds one article for each item element under the element given (the channel of RSS 2.0, the
    ''' rdf:RDF root of RSS 1.0); Nothing adds none.
    ''' </summary>
    Friend Sub AddChannelItems(ByVal oReport As ReportData, ByVal oElement As XmlElement)
        If oElement Is Nothing Then Return
        ' Only direct children are scanned, so articles are added in document order, and items
        ' nested deeper are not found.
        For Each oItem As XmlNode In oElement.ChildNodes
            If oItem.LocalName = "item" Then
                Dim oNode As New ReportNode
                oNode.Title = ChildText(oItem, "title")
                oNode.Key = ChildText(oItem, "guid")
                ' An empty guid counts as missing, so the link is tried next and then the title.
                ' An item with none of the three gets an empty key.
                If oNode.Key = "" Then oNode.Key = ChildText(oItem, "link")
                If oNode.Key = "" Then oNode.Key = oNode.Title
                ' RSS 2.0 uses pubDate and RSS 1.0 uses dc:date (local name date). An item usually
                ' has one of them, so joining the two gives that one. When both are present, the
                ' joined text does not parse.
                Dim strDate As String = ChildText(oItem, "pubDate") & ChildText(oItem, "date")
                Dim dtPublished As Date
                ' If parsing fails, Published keeps the ReportNode default, which is the time the
                ' node was created.
                If Date.TryParse(strDate, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtPublished) Then oNode.Published = dtPublished
                oReport.Add(oNode)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the trimmed text of the first direct child with that local name, including the text
    ''' of any nested markup, or "" if there is none.
    ''' </summary>
    Private Function ChildText(ByVal oItem As XmlNode, ByVal strName As String) As String
        For Each oChild As XmlNode In oItem.ChildNodes
            If oChild.LocalName = strName Then Return oChild.InnerText.Trim()
        Next
        Return ""
    End Function
End Module
