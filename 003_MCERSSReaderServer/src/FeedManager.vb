Option Compare Text

Imports System.IO
Imports System.Collections.Generic

''' <summary>
''' The feed list that the tray reads on its timer and the settings window edits: each feed with
''' the articles read from it, kept in one file, feeds.xml, in the data folder.
''' </summary>
Friend Class FeedManager

    Private ReadOnly mlstFeeds As New List(Of FeedEntry)
    Private mstrFile As String = ""

    ''' <summary>
    ''' Reads the list from the data folder; no file yet is an empty list. False when the file
    ''' can't be read, as while another program writes it.
    ''' </summary>
    Friend Function LoadFeeds(ByVal strFolder As String) As Boolean
        mstrFile = Path.Combine(strFolder, "feeds.xml")
        mlstFeeds.Clear()
        If Not File.Exists(mstrFile) Then Return True
        Try
            Dim oDoc As New XmlDocument
            oDoc.XmlResolver = Nothing
            oDoc.Load(mstrFile)
            For Each oFeed As XmlElement In oDoc.SelectNodes("feeds/feed")
                Dim feed As New FeedEntry
                feed.Title = oFeed.GetAttribute("title")
                feed.Url = oFeed.GetAttribute("url")
                feed.MsgType = CInt(Val(oFeed.GetAttribute("type")))
                feed.MsgTTL = CInt(Val(oFeed.GetAttribute("ttl")))
                feed.MsgLifeTime = CInt(Val(oFeed.GetAttribute("lifetime")))
                feed.StartDate = Date.Parse(oFeed.GetAttribute("start"), Globalization.CultureInfo.InvariantCulture)
                For Each oArticle As XmlElement In oFeed.SelectNodes("article")
                    Dim oNode As New ReportNode
                    oNode.Title = oArticle.GetAttribute("title")
                    oNode.Key = oArticle.GetAttribute("key")
                    oNode.Published = Date.Parse(oArticle.GetAttribute("published"), Globalization.CultureInfo.InvariantCulture)
                    feed.Statistics.Add(oNode)
                Next
                mlstFeeds.Add(feed)
            Next
            Return True
        Catch ex As IOException
            Return False
        End Try
    End Function

    Friend Sub Initialize(ByVal strFolder As String)
        LoadFeeds(strFolder)
    End Sub

    Friend Function SaveFeedList() As Boolean
        Dim oDoc As New XmlDocument
        Dim oFeeds As XmlElement = oDoc.AppendChild(oDoc.CreateElement("feeds"))
        For Each feed As FeedEntry In mlstFeeds
            Dim oFeed As XmlElement = oFeeds.AppendChild(oDoc.CreateElement("feed"))
            oFeed.SetAttribute("title", feed.Title)
            oFeed.SetAttribute("url", feed.Url)
            oFeed.SetAttribute("type", CStr(feed.MsgType))
            oFeed.SetAttribute("ttl", CStr(feed.MsgTTL))
            oFeed.SetAttribute("lifetime", CStr(feed.MsgLifeTime))
            oFeed.SetAttribute("start", feed.StartDate.ToString("o"))
            For lngItem As Long = 1 To feed.Statistics.ItemCount()
                Dim oArticle As XmlElement = oFeed.AppendChild(oDoc.CreateElement("article"))
                oArticle.SetAttribute("title", feed.Statistics.GetItem(lngItem).Title)
                oArticle.SetAttribute("key", feed.Statistics.GetItem(lngItem).Key)
                oArticle.SetAttribute("published", feed.Statistics.GetItem(lngItem).Published.ToString("o"))
            Next
        Next
        Try
            oDoc.Save(mstrFile)
            Return True
        Catch ex As IOException
            Return False
        End Try
    End Function

    Friend Function Count() As Integer
        Return mlstFeeds.Count
    End Function

    ''' <summary>
    ''' The feed at a position counted from 1.
    ''' </summary>
    Friend Function GetFeed(ByVal lngIndex As Long) As FeedEntry
        Return mlstFeeds(CInt(lngIndex) - 1)
    End Function

    Friend Sub AddFeed(ByVal feed As FeedEntry)
        mlstFeeds.Add(feed)
    End Sub

    Friend Sub RemoveFeed(ByVal strUrl As String)
        mlstFeeds.Remove(FindFeed(strUrl))
    End Sub

    Friend Function FindFeed(ByVal strUrl As String) As FeedEntry
        Return mlstFeeds.Find(Function(feed) feed.Url = strUrl)
    End Function

End Class

''' <summary>
''' A feed: MsgTTL is the number of minutes between two reads, MsgLifeTime the number of days its
''' articles are kept and MaxItems the number kept (0 keeps them all), StartDate the time it was
''' last read.
''' </summary>
Friend Class FeedEntry
    Friend Title As String = ""
    Friend Url As String = ""
    Friend MsgType As Integer = 0
    Friend MsgTTL As Integer = 60
    Friend MsgLifeTime As Integer = 7
    Friend StartDate As Date = Date.MinValue
    Friend MaxItems As Integer = 0
    Friend Statistics As New ReportData
End Class

''' <summary>
''' The articles of a feed, newest first once sorted.
''' </summary>
Friend Class ReportData

    Private ReadOnly mlstNodes As New List(Of ReportNode)

    Friend Function ItemCount() As Long
        Return mlstNodes.Count
    End Function

    Friend Function GetItem(ByVal lngIndex As Long) As ReportNode
        Return mlstNodes(CInt(lngIndex) - 1)
    End Function

    Friend Function FindByKey(ByVal strKey As String) As ReportNode
        Return mlstNodes.Find(Function(oNode) oNode.Key = strKey)
    End Function

    Friend Sub Add(ByVal oNode As ReportNode)
        mlstNodes.Add(oNode)
    End Sub

    Friend Sub Sort()
        mlstNodes.Sort(Function(oFirst, oSecond) oSecond.Published.CompareTo(oFirst.Published))
    End Sub

    Friend Sub RemoveBefore(ByVal dtCutoff As Date)
        mlstNodes.RemoveAll(Function(oNode) oNode.Published < dtCutoff)
    End Sub

    ''' <summary>
    ''' Keeps the first intMax articles; 0 keeps them all.
    ''' </summary>
    Friend Sub TrimTo(ByVal intMax As Integer)
        If intMax > 0 AndAlso mlstNodes.Count > intMax Then mlstNodes.RemoveRange(intMax, mlstNodes.Count - intMax)
    End Sub

End Class

''' <summary>
''' An article, known by its key (its guid, or else its link, or else its title).
''' </summary>
Friend Class ReportNode
    Friend Title As String = ""
    Friend Key As String = ""
    Friend Published As Date = Date.Now

    ''' <summary>
    ''' An article read again keeps the date it was first stored with, and the stored article
    ''' takes the title read now.
    ''' </summary>
    Friend Sub MergeFrom(ByVal oExisting As ReportNode)
        Published = oExisting.Published
        oExisting.Title = Title
    End Sub
End Class
