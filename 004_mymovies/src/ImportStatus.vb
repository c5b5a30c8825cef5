' Shows a dialog with the result of a movie import, filling its text box from the status string
' held on AddMovie when the form loads. Labels come from an XML localization file picked by the
' Language setting in the application's config file, both found under the install path read from
' the registry. The localization document is loaded on the first string lookup and reused
' afterwards.
Imports Microsoft.Win32
Public Class ImportStatus
    Dim xmlLocalization As Xml.XmlDocument = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub ImportStatus_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set localization strings performed at runtime
        SetLocalizationStrings()
        txtStatus.Text = AddMovie.strImportStatus
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub
    Private Sub SetLocalizationStrings()
        lblStatus.Text = LocalizationString(10268)
        btnOk.Text = LocalizationString(10034)
    End Sub
    Private Function LocalizationString(ByVal intStringId As Integer)
        Dim myNode As Xml.XmlNode
        ' If a load fails, the field stays Nothing, so every later lookup tries loading again.
        If xmlLocalization Is Nothing Then
            InitializeLocalization()
        End If
        If Not xmlLocalization Is Nothing Then
            ' For id 10268, this selects the str element whose id attribute is '10268'.
            myNode = xmlLocalization.SelectSingleNode("/localization/str[@id = '" & intStringId & "']")
            If Not myNode Is Nothing Then
                LocalizationString = myNode.InnerText
            Else
                ' A missing id or an unloadable file gives a visible placeholder instead of an
                ' exception.
                LocalizationString = "Localization failed: " & intStringId
            End If
        Else
            LocalizationString = "Localization failed: " & intStringId
        End If
    End Function
    Private Sub InitializeLocalization()
        Dim strLanguage As String = LocalizationLanguage()
        Dim e As Exception
        Try
            xmlLocalization = New Xml.XmlDocument
            xmlLocalization.XmlResolver = Nothing
            ' The install path is joined directly, so it must end with a separator. Language "de"
            ' gives Localization\localization_de.xml.
            xmlLocalization.Load(GetInstallPath() & "Localization\localization_" & strLanguage & ".xml")
        Catch e
            xmlLocalization = Nothing
        End Try
    End Sub
    Function GetNodeAttribute(ByVal Node As Xml.XmlNode, ByVal AttributeName As String, ByVal DefaultValue As String) As String
        Dim NodeAttribute As Xml.XmlAttribute
        If Not Node Is Nothing Then
            NodeAttribute = Node.Attributes.GetNamedItem(AttributeName)
            If NodeAttribute Is Nothing Then
                GetNodeAttribute = DefaultValue
            Else
                GetNodeAttribute = NodeAttribute.Value
            End If
        Else
            GetNodeAttribute = DefaultValue
        End If
    End Function
    Private Function LocalizationLanguage()
        Dim xmlProperties As New Xml.XmlDocument
        Dim xmlLanguage As Xml.XmlNode
        xmlProperties.XmlResolver = Nothing
        xmlProperties.Load(GetInstallPath() & "mymovies.exe.config")
        xmlLanguage = xmlProperties.SelectSingleNode("configuration/appSettings/add[@key = 'Language']")
        If Not xmlLanguage Is Nothing Then
            ' Falls back to "en" when the Language entry or its value attribute is missing.
            LocalizationLanguage = GetNodeAttribute(xmlLanguage, "value", "en")
        Else
            LocalizationLanguage = "en"
        End If
    End Function
    Function GetInstallPath()
        Dim rkSoftware As RegistryKey = Registry.LocalMachine.OpenSubKey("Software")
        Dim rkApp As RegistryKey = rkSoftware.OpenSubKey("My Movies")
        ' Returns an empty string when the InstallPath value does not exist.
        GetInstallPath = rkApp.GetValue("InstallPath", "")
        rkApp.Close()
        rkSoftware.Close()
    End Function
End Class
