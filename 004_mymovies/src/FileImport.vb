''' <summary>
''' Lets the user pick a tab-separated text file of movie titles, previews each parsed line in a
''' text box, and keeps the chosen path in the shared field for the caller to read once the dialog
''' closes with OK. On load, the shared path is cleared, captions are filled from a per-language
''' localization XML file, and Cancel and Import are given their dialog results. The language comes
''' from the application config and the folder comes from the registry install path. Lookups that
''' fail return a visible placeholder instead of throwing.
''' </summary>
Public Class FileImport

    Public Shared strImportFile As String = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub FileImport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A file chosen in an earlier dialog is not imported again.
        strImportFile = Nothing
        SetLocalizationStrings()
        ' Binding Esc and Enter to these buttons, and giving each a DialogResult, lets the form
        ' close itself with Cancel or OK without click handlers.
        Me.CancelButton = btnCancel
        btnCancel.DialogResult = DialogResult.Cancel
        Me.AcceptButton = btnImport
        btnImport.DialogResult = DialogResult.OK
    End Sub

    Private Sub SetLocalizationStrings()
        Me.Text = LocalizationString(10282) 'Offline Title Import
        lblDescription.Text = LocalizationString(10283) 'Select a clear text file containing one column with movie title, and optionally a second column with disc id. Columns should be seperated with tab.
        btnSelectFile.Text = LocalizationString(10284) 'Select file
        btnImport.Text = LocalizationString(10285) 'Import
        btnCancel.Text = LocalizationString(10286) 'Cancel
    End Sub

    Private Sub btnSelectFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFile.Click
        If dlgOpenFile.ShowDialog(Me) = DialogResult.OK Then
            ' Shared, so the chosen path stays readable after the dialog closes.
            strImportFile = dlgOpenFile.FileName
            ' Lines are previewed as they are read, and the text box contents are appended, so
            ' picking a second file adds to the earlier preview rather than replacing it.
            Dim sr As New IO.StreamReader(strImportFile)
            Dim sValue As String = Nothing
            Do
                sValue = sr.ReadLine
                If Not sValue Is Nothing Then
                    Dim sValues() As String = Strings.Split(sValue, Chr(9))
                    Dim sTitle As String = ""
                    Dim intDisc As Integer = 0
                    sTitle = sValues(0)
                    ' A missing or non-numeric second column leaves the disc at 0, which shows no
                    ' suffix: "Alien<tab>3" becomes "Alien (Disc 3)", "Alien<tab>x" becomes
                    ' "Alien", and a line starting with a tab is skipped because its title is
                    ' empty.
                    If UBound(sValues) > 0 AndAlso IsNumeric(sValues(1)) Then
                        intDisc = CInt(sValues(1))
                    End If
                    If Not sTitle = "" Then
                        If Not intDisc = 0 Then
                            txtTitles.Text &= (sTitle & " (Disc " & intDisc & ")" & vbCrLf)
                        Else
                            txtTitles.Text &= (sTitle & vbCrLf)
                        End If
                    End If
                End If
            Loop Until sValue Is Nothing
            sr.Close()
        End If
    End Sub

#Region "Localization"

    Private xmlLocalization As xml.XmlDocument = Nothing
    Private Function LocalizationString(ByVal intStringId As Integer)
        ' Loading is lazy, and a failed load leaves the document Nothing, so each later lookup
        ' tries to load it again.
        If xmlLocalization Is Nothing Then InitializeLocalization()

        If Not xmlLocalization Is Nothing Then
            ' An id with no matching str element yields the placeholder text with the id rather
            ' than an error.
            Dim node As System.Xml.XmlNode = xmlLocalization.SelectSingleNode("/localization/str[@id = '" & intStringId & "']")
            If Not node Is Nothing Then
                Return node.InnerText
            Else
                Return "Localization failed: " & intStringId
            End If
        Else
            Return "Localization failed: " & intStringId
        End If
    End Function

    Private Sub InitializeLocalization()
        Dim strLanguage As String
        ' A missing config or install key falls back like a missing file.
        Try
            strLanguage = LocalizationLanguage()
            xmlLocalization = New xml.XmlDocument
            ' The install path is concatenated directly, so the registry value has to end with a
            ' path separator for this file name to resolve.
            xmlLocalization.Load(GetInstallPath() & "Localization\localization_" & strLanguage & ".xml")
        Catch ex As Exception
            xmlLocalization = Nothing
        End Try
    End Sub

    Public Function GetNodeAttribute(ByVal Node As Xml.XmlNode, ByVal AttributeName As String, ByVal DefaultValue As String) As String
        If Not Node Is Nothing Then
            Dim attribute As Xml.XmlAttribute = Nothing
            attribute = CType(Node.Attributes.GetNamedItem(AttributeName), Xml.XmlAttribute)
            If attribute Is Nothing Then
                Return DefaultValue
            Else
                Return attribute.Value
            End If
        Else
            Return DefaultValue
        End If
    End Function

    Private Function LocalizationLanguage()
        Dim settings As New xml.XmlDocument
        settings.Load(GetInstallPath() & "mymovies.exe.config")
        Dim resRoot As System.Xml.XmlNode
        ' Without a Language entry, or without a value attribute on it, English is used.
        resRoot = settings.SelectSingleNode("configuration/appSettings/add[@key = 'Language']")
        If Not resRoot Is Nothing Then
            Return GetNodeAttribute(resRoot, "value", "en")
        Else
            Return "en"
        End If
    End Function

    Public Function GetInstallPath()
        Dim RegistryLM As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim RegistrySoftware As Microsoft.Win32.RegistryKey
        Dim MyMovies As Microsoft.Win32.RegistryKey
        ' A missing key here leads to an exception; when this is called from
        ' InitializeLocalization, that exception is caught and the captions become placeholders.
        RegistrySoftware = RegistryLM.OpenSubKey("Software")
        MyMovies = RegistrySoftware.OpenSubKey("My Movies")
        GetInstallPath = MyMovies.GetValue("InstallPath", "")
        MyMovies.Close()
        RegistrySoftware.Close()
    End Function

#End Region
End Class
