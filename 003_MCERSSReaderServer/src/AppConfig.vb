Option Compare Text

Imports System.IO

''' <summary>
''' The program's settings, the proxy the feeds are read through, kept in settings.xml in the data
''' folder.
''' </summary>
Friend Class AppConfig
    Friend UseProxy As Boolean = False
    Friend ProxyServer As String = ""
    Friend ProxyPort As Integer = 0
    Friend ProxyUser As String = ""
    Friend ProxyPassword As String = ""
    Friend ProxyDomain As String = ""

    ''' <summary>
    ''' Load and Save both build this path again on each call from the data directory.
    ''' </summary>
    Private Function SettingsFile() As String
        Return Path.Combine(SystemHelper.GetDataDirectory(), "settings.xml")
    End Function

    Friend Sub Load()
        ' With no file yet, every field keeps its default, which means no proxy and port 0.
        If Not File.Exists(SettingsFile()) Then Return
        Dim oDoc As New XmlDocument
        ' Nothing here means that DTDs and other external resources named in the file are not
        ' fetched while it loads.
        oDoc.XmlResolver = Nothing
        oDoc.Load(SettingsFile())
        ' The document needs a proxy element under a settings root, which is the shape Save
        ' writes.
        Dim oProxy As XmlElement = oDoc.SelectSingleNode("settings/proxy")
        ' Option Compare Text makes this comparison ignore case, so "true" counts as well as the
        ' "True" that CStr writes in Save.
        UseProxy = oProxy.GetAttribute("use") = "True"
        ProxyServer = oProxy.GetAttribute("server")
        ' Val reads only the leading number, so "8080x" gives 8080, and empty or non-numeric text
        ' gives 0.
        ProxyPort = CInt(Val(oProxy.GetAttribute("port")))
        ProxyUser = oProxy.GetAttribute("user")
        ProxyPassword = oProxy.GetAttribute("password")
        ProxyDomain = oProxy.GetAttribute("domain")
    End Sub

    Friend Sub Save()
        Dim oDoc As New XmlDocument
        ' The whole file is written again each time, as settings/proxy with one attribute for each
        ' field, which Load then reads back.
        Dim oProxy As XmlElement = oDoc.AppendChild(oDoc.CreateElement("settings")).AppendChild(oDoc.CreateElement("proxy"))
        oProxy.SetAttribute("use", CStr(UseProxy))
        oProxy.SetAttribute("server", ProxyServer)
        oProxy.SetAttribute("port", CStr(ProxyPort))
        oProxy.SetAttribute("user", ProxyUser)
        oProxy.SetAttribute("password", ProxyPassword)
        oProxy.SetAttribute("domain", ProxyDomain)
        oDoc.Save(SettingsFile())
    End Sub
End Class

''' <summary>
''' The program's pictures: the tray icon.
''' </summary>
Friend Class AppResources
    Friend ReadOnly Property Icon() As Icon
        Get
            ' The tray icon is the system's stock application icon.
            Return SystemIcons.Application
        End Get
    End Property
End Class
