' Reads and writes the application's settings and serves localized text, plugin, filter and
' restriction lists to its callers. Configuration is stored in two places: appSettings entries and
' per-user restrictions in mymovies.exe.config, which is reloaded from disk on every call, and
' values under the application's key in HKLM\Software. Localized strings come from two shared
' XmlDocuments, the chosen language and English. Both are loaded together on first use, and each
' lookup falls back from one to the other. Data providers are found by reflection over
' Modules\*.dll and cached by name. Most list methods return pipe-separated, single-quoted values
' for script callers.
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Web
Imports System.Xml
Imports System.IO
Imports System.Management
Imports Microsoft.Win32

<ComClass("887FEC41-2048-4804-9AA9-2765046D9702", "790D54EC-5970-4F61-BD33-A7D6871E41EA", "0AB3FCCE-4406-4F5D-B262-2831F9E1F28E")> _
Public Partial Class collection

    ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dntips/html/msdn_comnetvb.asp
    Public Const ClassId As String = "887FEC41-2048-4804-9AA9-2765046D9702"
    Public Const InterfaceId As String = "790D54EC-5970-4F61-BD33-A7D6871E41EA"
    Public Const EventsId As String = "0AB3FCCE-4406-4F5D-B262-2831F9E1F28E"

    Private Declare Sub keybd_event Lib "user32" _
            (ByVal bVk As Byte, _
             ByVal bScan As Byte, _
             ByVal dwFlags As Long, _
             ByVal dwExtraInfo As Long)
    
    Private Const KEYEVENTF_KEYUP As Integer = &H2
    Private Const VK_LWIN As Integer = &H5B

    Private Declare Function CreateHardLink Lib "kernel32.dll" Alias "CreateHardLinkA" (ByVal lpFileName As String, ByVal lpExistingFileName As String, ByRef lpSecurityAttributes As Long) As Long
    Private strFocusTableHtml As String
    ''' <summary>
    ''' Per-instance item fields start at 0, False or "", except the rating text, which starts as
    ''' "Unrated".
    ''' </summary>
    Private strItemTitle As String = ""
    Private strItemOriginalTitle As String = ""
    Private strItemTagLine As String = ""
    Private strItemDescription As String = ""
    Private strItemDirector As String = ""
    Private intItemYear As Integer = 0
    Private strItemDVDRelease As String = ""
    Private intItemRating As Integer = 0
    Private intItemRuntime As Integer = 0
    Private strItemCover As String = ""
    Private intItemCoverWidth As Integer = 0
    Private intItemCoverHeight As Integer = 0
    Private strItemGenre As String = ""
    Private bolItemOnline As Boolean = False
    Private bolItemWatched As Boolean = False
    Private intItemDiscNumber As Integer = 0
    Private strItemFolder As String = ""
    Private strItemTrailer As String = ""
    Private strItemMPAARating As String = "Unrated"
    Private strItemMPAARatingCause As String = ""
    Private strItemDataProvider As String = ""
    ''' <summary>
    ''' Actor and director fields hold one person each per instance. They use the same defaults as
    ''' the item fields above.
    ''' </summary>
    Private strActorName As String = ""
    Private strActorPhoto As String = ""
    Private intActorPhotoWidth As Integer = 0
    Private intActorPhotoHeight As Integer = 0
    Private strActorBiography As String = ""
    Private strDirectorName As String = ""
    Private strDirectorPhoto As String = ""
    Private intDirectorPhotoWidth As Integer = 0
    Private intDirectorPhotoHeight As Integer = 0
    Private strDirectorBiography As String = ""

    ''' <summary>
    ''' The localization cache is shared by every instance and by the shared methods.
    ''' xmlLocalization holds the selected language and xmlLocalizationDefault holds English. Both
    ''' are Nothing until the first lookup, or after UnloadLocalization.
    ''' </summary>
    Private Shared xmlLocalization As XmlDocument = Nothing
    Private Shared xmlLocalizationDefault As XmlDocument = Nothing

    ''' <summary>
    ''' These are Shared, so there is one copy for the whole process. A value set through one
    ''' instance is seen by all the others.
    ''' </summary>
    Shared strDaemonPath As String = "c:\program files\d-tools\daemon.exe"
    Shared strExternalPlayerPath As String = ""

    Shared bolExternalPlayerExited As Boolean = False
    Shared intTotalSourceBytes As Long = 0
    Shared intTotalFinishedBytes As Long = 0
    Shared bolFinished As Boolean = False
    Shared bolFailed As Boolean = False

    Dim objAddThreadArguments As AddTitleThreadArguments
    Dim objUpdateThreadArguments As UpdateTitleThreadArguments
    Dim dicExtentions As New ListDictionary
    ''' <summary>
    ''' Maps each provider's ProviderName to its instance. LoadDataProviders fills it on first use.
    ''' </summary>
    Dim hshDataProviders As New Hashtable

    ''' <summary>
    ''' Fixed list of genre names. A name passed to LocalizationGenreString that has no translation
    ''' comes back unchanged.
    ''' </summary>
    Shared aryGenres() As String = {"Accessories", "Action", "Adult", "Adventure", "Animation", "Anime", "Classic", "Comedy", "Crime", "Documentary", "Drama", "Family", "Fantasy", "Film-Noir", "Foreign", "Horror", "Martial Arts", "Music", "Musical", "Mystery", "Romance", "Science-Fiction", "Short", "Special Interest", "Sports", "Suspense/Thriller", "Television", "War", "Western", "Other"}

    ''' <summary>
    ''' Looks up a string by numeric id. The chain is: the selected language file, then the English
    ''' file, then the text "Localization failed: &lt;id&gt;". strForce only has an effect when this
    ''' call triggers the first load.
    ''' </summary>
    Public Function LocalizationString(ByVal intStringId As Integer, Optional ByVal strForce As String = "")
        Dim xmlItem As XmlNode

        ' If the selected file failed to load earlier, this stays Nothing, so every lookup tries
        ' loading both files again.
        If xmlLocalization Is Nothing Then
            InitializeLocalization(strForce)
        End If

        If Not xmlLocalization Is Nothing Then
            xmlItem = xmlLocalization.SelectSingleNode("/localization/str[@id = '" & intStringId & "']")
            If Not xmlItem Is Nothing Then
                Return xmlItem.InnerXml
            Else
                Return LocalizationDefaultString(intStringId)
            End If
        Else
            Return LocalizationDefaultString(intStringId)
        End If
    End Function

    ''' <summary>
    ''' Same lazy load as LocalizationString, but it matches a genre element by its name attribute.
    ''' When neither file has the genre, the English fallback returns the given name as-is, so
    ''' "Western" with no entries yields "Western".
    ''' </summary>
    Public Function LocalizationGenreString(ByVal strGenreName As String, Optional ByVal strForce As String = "")
        Dim xmlItem As XmlNode

        If xmlLocalization Is Nothing Then
            InitializeLocalization(strForce)
        End If

        If Not xmlLocalization Is Nothing Then
            xmlItem = xmlLocalization.SelectSingleNode("/localization/genres/genre[@name = '" & strGenreName & "']")
            If Not xmlItem Is Nothing Then
                Return xmlItem.InnerXml
            Else
                Return LocalizationDefaultGenreString(strGenreName)
            End If
        Else
            Return LocalizationDefaultGenreString(strGenreName)
        End If
    End Function

    ''' <summary>
    ''' Shared copy of LocalizationString, callable without an instance. It uses the same cache and
    ''' falls back through LocalizationDefaultStringShared.
    ''' </summary>
    Public Shared Function LocalizationStringShared(ByVal intStringId As Integer, Optional ByVal strForce As String = "")
        Dim xmlItem As XmlNode

        If xmlLocalization Is Nothing Then
            InitializeLocalization(strForce)
        End If

        If Not xmlLocalization Is Nothing Then
            xmlItem = xmlLocalization.SelectSingleNode("/localization/str[@id = '" & intStringId & "']")
            If Not xmlItem Is Nothing Then
                Return xmlItem.InnerXml
            Else
                Return LocalizationDefaultStringShared(intStringId)
            End If
        Else
            Return LocalizationDefaultStringShared(intStringId)
        End If
    End Function

    ''' <summary>
    ''' Second step of the fallback: reads only the English document. It returns "Localization
    ''' failed: 42" for id 42 when the id or the document is missing.
    ''' </summary>
    Public Function LocalizationDefaultString(ByVal intStringId As Integer)
        Dim xmlItem As XmlNode

        If Not xmlLocalizationDefault Is Nothing Then
            xmlItem = xmlLocalizationDefault.SelectSingleNode("/localization/str[@id = '" & intStringId & "']")
            If Not xmlItem Is Nothing Then
                Return xmlItem.InnerXml
            Else
                Return "Localization failed: " & intStringId
            End If
        Else
            Return "Localization failed: " & intStringId
        End If
    End Function

    ''' <summary>
    ''' English-only genre lookup. Its last resort is the input name itself rather than an error
    ''' string.
    ''' </summary>
    Public Function LocalizationDefaultGenreString(ByVal strGenreName As String)
        Dim xmlItem As XmlNode

        If Not xmlLocalizationDefault Is Nothing Then
            xmlItem = xmlLocalizationDefault.SelectSingleNode("/localization/genres/genre[@name = '" & strGenreName & "']")
            If Not xmlItem Is Nothing Then
                Return xmlItem.InnerXml
            Else
                Return strGenreName
            End If
        Else
            Return strGenreName
        End If
    End Function

    ''' <summary>
    ''' Shared twin of LocalizationDefaultString, with identical results.
    ''' </summary>
    Public Shared Function LocalizationDefaultStringShared(ByVal intStringId As Integer)
        Dim xmlItem As XmlNode

        If Not xmlLocalizationDefault Is Nothing Then
            xmlItem = xmlLocalizationDefault.SelectSingleNode("/localization/str[@id = '" & intStringId & "']")
            If Not xmlItem Is Nothing Then
                Return xmlItem.InnerXml
            Else
                Return "Localization failed: " & intStringId
            End If
        Else
            Return "Localization failed: " & intStringId
        End If
    End Function

    ''' <summary>
    ''' Clears both shared documents for all instances. The next lookup reloads them, so a changed
    ''' Language setting or a new strForce takes effect.
    ''' </summary>
    Public Sub UnloadLocalization()
        xmlLocalization = Nothing
        xmlLocalizationDefault = Nothing
    End Sub

    ''' <summary>
    ''' Picks the language: strForce when it is non-empty, otherwise the Language key from the
    ''' config file, which defaults to "en". Then it loads localization_&lt;lang&gt;.xml and
    ''' localization_en.xml from the Localization folder, each independently.
    ''' </summary>
    Private Shared Sub InitializeLocalization(Optional ByVal strForce As String = "")
        Dim strLocalization As String

        If strForce <> "" Then
            strLocalization = strForce
        Else
            strLocalization = LocalizationLanguage()
        End If

        Try
            xmlLocalization = New XmlDocument
            ' With no resolver, the loader fetches no external DTDs or entities.
            xmlLocalization.XmlResolver = Nothing
            xmlLocalization.Load(GetInstallPath() & "Localization\localization_" & strLocalization & ".xml")
        Catch e As Exception
            ' A load failure leaves this Nothing, so lookups skip to the English document. They
            ' never see a partly loaded one.
            xmlLocalization = Nothing
        End Try

        Try
            xmlLocalizationDefault = New XmlDocument
            xmlLocalizationDefault.XmlResolver = Nothing
            xmlLocalizationDefault.Load(GetInstallPath() & "Localization\localization_en.xml")
        Catch e As Exception
            xmlLocalizationDefault = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Upserts an appSettings entry: it loads the config, finds &lt;add key=strName&gt;, and then
    ''' sets its value or appends a new add element. The file is rewritten on every call.
    ''' </summary>
    Public Function SetConfiguration(ByVal strName As String, ByVal strValue As String)
        Dim xmlConfiguration As New XmlDocument
        Dim xmlItem As XmlNode
        Dim xmlParent As XmlNode

        ' load document
        xmlConfiguration.XmlResolver = Nothing
        xmlConfiguration.Load(GetInstallPath() & "mymovies.exe.config")

        ' get configuration item
        xmlItem = xmlConfiguration.SelectSingleNode("configuration/appSettings/add[@key = '" & strName & "']")
        If Not xmlItem Is Nothing Then
            ' fine
            SetNodeAttribute(xmlItem, "key", strName)
            ' For a found node, the key is rewritten with the value it already matched, so only
            ' the value changes.
            SetNodeAttribute(xmlItem, "value", strValue)
        Else
            ' create node
            xmlParent = xmlConfiguration.SelectSingleNode("configuration/appSettings")
            ' If there is no appSettings element, nothing is added, but the document is still
            ' saved unchanged.
            If Not xmlParent Is Nothing Then
                ' create new item node
                xmlItem = xmlConfiguration.CreateElement("add")
                ' now populate values
                SetNodeAttribute(xmlItem, "key", strName)
                SetNodeAttribute(xmlItem, "value", strValue)
                xmlParent.AppendChild(xmlItem)
            End If
        End If

        ' save the document
        xmlConfiguration.Save(GetInstallPath() & "mymovies.exe.config")
    End Function

    ''' <summary>
    ''' Upserts a per-user restriction under appSettings/restrictions. A restriction element is
    ''' keyed by its name attribute, which holds a user name or "*". Its value is a certification
    ''' name, or empty.
    ''' </summary>
    Public Function SetRestriction(ByVal strName As String, ByVal strValue As String)
        Dim xmlConfiguration As New XmlDocument
        Dim xmlItem As XmlNode
        Dim xmlParent As XmlNode
        Dim xmlChildren As XmlNode


        ' load document
        xmlConfiguration.XmlResolver = Nothing
        xmlConfiguration.Load(GetInstallPath() & "mymovies.exe.config")

        ' get configuration item
        ' A Windows user name holds no double quote, so it can be the XPath literal's quote.
        xmlItem = xmlConfiguration.SelectSingleNode("configuration/appSettings/restrictions/restriction[@name = """ & strName & """]")
        If Not xmlItem Is Nothing Then
            ' fine
            SetNodeAttribute(xmlItem, "name", strName)
            SetNodeAttribute(xmlItem, "value", strValue)
        Else
            ' create node
            xmlParent = xmlConfiguration.SelectSingleNode("configuration/appSettings")
            If Not xmlParent Is Nothing Then
                ' now check children
                xmlChildren = xmlConfiguration.SelectSingleNode("configuration/appSettings/restrictions")
                ' The restrictions container is created on the first restriction written, so a
                ' fresh config needs no prepared element.
                If xmlChildren Is Nothing Then
                    xmlChildren = xmlConfiguration.CreateElement("restrictions")
                    xmlParent.AppendChild(xmlChildren)
                End If

                ' create new item node
                xmlItem = xmlConfiguration.CreateElement("restriction")
                ' now populate values
                SetNodeAttribute(xmlItem, "name", strName)
                SetNodeAttribute(xmlItem, "value", strValue)
                xmlChildren.AppendChild(xmlItem)
            End If
        End If

        ' save the document
        xmlConfiguration.Save(GetInstallPath() & "mymovies.exe.config")
    End Function

    ''' <summary>
    ''' Scans Modules\*.dll. For every exported type with a public parameterless constructor, it
    ''' creates one instance and caches it under the instance's ProviderName.
    ''' </summary>
    Private Sub LoadDataProviders()
        Dim strFile As String
        Dim aryTypes() As System.Type
        Dim objConstructorInfo As System.Reflection.ConstructorInfo
        Dim objProvider As Object
        Dim i As Long
        Dim strProviderName As String
        Dim strProviderDescription As String

        ' Dir with a pattern starts the enumeration. Dir() without arguments continues it and
        ' returns "" when no files remain.
        strFile = Dir(GetInstallPath() & "Modules\*.dll")

        Do While strFile <> ""
            Dim providerAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(GetInstallPath() & "Modules\" & strFile)
            aryTypes = providerAssembly.GetExportedTypes()
            For i = 0 To UBound(aryTypes)
                ' get the constructor of the class, without any parameter
                objConstructorInfo = aryTypes(i).GetConstructor(System.Type.EmptyTypes)
                ' Types without a parameterless constructor are skipped. Every type that has one
                ' is instantiated and must expose ProviderName and ProviderDescription, or the
                ' late-bound reads below throw.
                If Not objConstructorInfo Is Nothing Then
                    objProvider = objConstructorInfo.Invoke(System.Type.EmptyTypes)
                    ' These calls are late-bound on Object, so providers need no shared interface,
                    ' only members with these names.
                    strProviderName = objProvider.ProviderName
                    strProviderDescription = objProvider.ProviderDescription
                    ' Hashtable.Add throws when two providers report the same ProviderName, which
                    ' stops the scan.
                    hshDataProviders.Add(strProviderName, objProvider)
                End If
            Next
            strFile = Dir()
        Loop
    End Sub

    Public Function GetVersion() As String
        Dim strVersion As String = System.Reflection.Assembly.GetExecutingAssembly().GetName.Version.ToString()
        ' highly fancy version
        Dim strPrettyVersion As String

        strPrettyVersion = ((Integer.Parse(strVersion.Replace(".", "")) / 10) - 100)
        strVersion = strPrettyVersion.ToString()
        strVersion = strVersion.Insert(1, ".")

        Return strVersion
    End Function

    ''' <summary>
    ''' Returns provider names joined by "|", in Hashtable key order rather than load order. When no
    ''' DLL yields a provider, the count stays 0, so every call rescans the folder.
    ''' </summary>
    Public Function GetDataProviderNames()
        If hshDataProviders.Count = 0 Then
            LoadDataProviders()
        End If

        ' With zero providers this declares an empty array (upper bound -1), and String.Join
        ' returns "".
        Dim strKeys(hshDataProviders.Count - 1) As String

        hshDataProviders.Keys.CopyTo(strKeys, 0)

        Return String.Join("|", strKeys)
    End Function

    ''' <summary>
    ''' Reads the id element of each file in the Localization folder, in the order
    ''' Directory.GetFiles returns them. It gives something like 'A'|'B', with '?' for a file that
    ''' has no id. GetLanguageIds walks the same folder to build the matching codes.
    ''' </summary>
    Public Function GetLanguageNames()
        Dim strFile As String
        Dim aryFiles() As String
        Dim xmlLanguage As XmlDocument
        Dim xmlItem As XmlNode
        Dim strOutput As String

        aryFiles = Directory.GetFiles(GetInstallPath() & "\Localization")
        For Each strFile In aryFiles
            xmlLanguage = New XmlDocument
            xmlLanguage.XmlResolver = Nothing
            xmlLanguage.Load(strFile)
            xmlItem = xmlLanguage.SelectSingleNode("localization/id")
            If Not xmlItem Is Nothing Then
                strOutput = strOutput & "'" & xmlItem.InnerText & "'" & "|"
            Else
                ' A file without an id still gets an entry. This keeps positions aligned with
                ' GetLanguageIds.
                strOutput = strOutput & "'?'" & "|"
            End If
        Next

        If strOutput <> "" Then
            ' Drops the trailing "|". An empty folder leaves strOutput as Nothing, which VB
            ' compares equal to "", so the method returns "".
            Return Mid(strOutput, 1, Len(strOutput) - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Extracts the language code between the first "_" and the last "." of each file name, quoted
    ''' and joined by "|".
    ''' </summary>
    Public Function GetLanguageIds()
        Dim strFile As String
        Dim aryFiles() As String
        Dim strOutput As String
        Dim strFileShort As String
        Dim strLanguage As String

        aryFiles = Directory.GetFiles(GetInstallPath() & "\Localization")
        For Each strFile In aryFiles
            ' Trace for localization_sv-SE.xml: "_" is at position 13 and the last "." at 19. Mid
            ' therefore starts at 14 and takes 19 - 13 - 1 = 5 characters, giving "sv-SE".
            strFileShort = Path.GetFileName(strFile)
            ' localization_sv-SE.xml
            strLanguage = Mid(strFileShort, InStr(strFileShort, "_") + 1, InStrRev(strFileShort, ".") - InStr(strFileShort, "_") - 1)
            strOutput = strOutput & "'" & strLanguage & "'" & "|"
        Next

        If strOutput <> "" Then
            Return Mid(strOutput, 1, Len(strOutput) - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' True only if mymovies.mdb exists and a Jet connection to it opens. Any exception during open
    ''' or close yields False.
    ''' </summary>
    Public Function CanAccessDatabase() As Boolean
        Dim cnnData As OleDbConnection
        Dim ex As Exception

        If IO.File.Exists(GetDatabasePath() & "mymovies.mdb") Then
            Try
                cnnData = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
                cnnData.Open()
                cnnData.Close()
            Catch ex
                Return False
            End Try
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Lists filter names sorted by nvcName, each escaped for script and single-quoted, for example
    ''' 'Kids'|'New'.
    ''' </summary>
    Public Function GetFilterNames()
        Dim cnnData As OleDbConnection
        Dim cmdData As OleDbCommand
        Dim drData As OleDbDataReader
        Dim strOutput As String
        Dim strName As String

        cnnData = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        cnnData.Open()
        cmdData = cnnData.CreateCommand()
        cmdData.CommandText = "SELECT nvcName FROM tblFilters ORDER BY nvcName;"
        drData = cmdData.ExecuteReader()
        ' An empty table leaves strOutput as Nothing, which the check below treats as "".
        Do While drData.Read()
            ' The names are escaped and wrapped in single quotes.
            strName = drData.GetValue(0)
            strOutput &= "'" & EscapeJavaScript(strName) & "'" & "|"
        Loop
        cnnData.Close()

        If strOutput <> "" Then
            Return Mid(strOutput, 1, Len(strOutput) - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns filter ids unquoted, such as 3|7, using the same ORDER BY nvcName as GetFilterNames.
    ''' With distinct names, the n-th id belongs to the n-th name.
    ''' </summary>
    Public Function GetFilterIds()
        Dim cnnData As OleDbConnection
        Dim cmdData As OleDbCommand
        Dim drData As OleDbDataReader
        Dim strOutput As String
        Dim intId As Integer

        cnnData = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        cnnData.Open()
        cmdData = cnnData.CreateCommand()
        cmdData.CommandText = "SELECT intId FROM tblFilters ORDER BY nvcName;"
        drData = cmdData.ExecuteReader()
        Do While drData.Read()
            intId = drData.GetValue(0)
            strOutput &= intId & "|"
        Loop
        cnnData.Close()

        If strOutput <> "" Then
            Return Mid(strOutput, 1, Len(strOutput) - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reads the value attribute of &lt;add key=strName&gt;, fresh from disk each call. It returns
    ''' Nothing when the key or the attribute is absent.
    ''' </summary>
    Public Function GetConfiguration(ByVal strName As String) As String
        Dim xmlConfiguration As New XmlDocument
        Dim xmlItem As XmlNode

        ' load document
        xmlConfiguration.XmlResolver = Nothing
        xmlConfiguration.Load(GetInstallPath() & "mymovies.exe.config")

        ' get configuration item
        xmlItem = xmlConfiguration.SelectSingleNode("configuration/appSettings/add[@key = '" & strName & "']")
        If Not xmlItem Is Nothing Then
            Return GetNodeAttribute(xmlItem, "value", Nothing)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Opens HKLM\Software and the application's key read-only. It returns the value as stored, or
    ''' Nothing when the key or value is missing.
    ''' </summary>
    Public Function GetMachineConfigurationString(ByVal strName As String)
        Dim regLocal As RegistryKey = Registry.LocalMachine
        Dim regSoftware As RegistryKey
        Dim regData As RegistryKey

        regSoftware = regLocal.OpenSubKey("Software")
        regData = regSoftware.OpenSubKey("My Movies")
        If Not regData Is Nothing Then
            Return regData.GetValue(strName, Nothing)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Writes a string under the application's HKLM key, or under strPath beneath it. Missing keys
    ''' are created first. With bolReplace False, an existing value is kept and only a missing one
    ''' is written.
    ''' </summary>
    Public Sub SetMachineConfigurationString(ByVal strName As String, ByVal strValue As String, Optional ByVal strPath As String = "", Optional ByVal bolReplace As Boolean = True)
        Dim regLocal As RegistryKey = Registry.LocalMachine
        Dim regSoftware As RegistryKey
        Dim regData As RegistryKey
        Dim regPath As RegistryKey

        regSoftware = regLocal.OpenSubKey("Software", True)
        regData = regSoftware.OpenSubKey("My Movies", True)
        ' CreateSubKey returns a key, but the code reopens it with OpenSubKey(..., True) so that
        ' regData is writable.
        If regData Is Nothing Then
            regSoftware.CreateSubKey("My Movies")
            regData = regSoftware.OpenSubKey("My Movies", True)
        End If

        ' An empty strPath writes directly into the application key.
        If strPath <> "" Then
            regPath = regData.OpenSubKey(strPath, True)
            If regPath Is Nothing Then
                regData.CreateSubKey(strPath)
                regPath = regData.OpenSubKey(strPath, True)
            End If
        Else
            regPath = regData
        End If

        ' set only if missing, or replace is explicit
        If (regPath.GetValue(strName) Is Nothing) Or (bolReplace) Then
            regPath.SetValue(strName, strValue)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the restriction for one name, such as a user name or "*". It returns its value
    ''' attribute, or Nothing when there is no such entry.
    ''' </summary>
    Public Function GetRestriction(ByVal strName As String) As String
        Dim xmlConfiguration As New XmlDocument
        Dim xmlItem As XmlNode

        ' load document
        xmlConfiguration.XmlResolver = Nothing
        xmlConfiguration.Load(GetInstallPath() & "mymovies.exe.config")

        ' get configuration item
        ' A Windows user name holds no double quote, so it can be the XPath literal's quote.
        xmlItem = xmlConfiguration.SelectSingleNode("configuration/appSettings/restrictions/restriction[@name = """ & strName & """]")
        If Not xmlItem Is Nothing Then
            Return GetNodeAttribute(xmlItem, "value", Nothing)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Maps the current user's restriction to an intSort value from tblCertifications. It returns
    ''' "10" when no restriction applies to the user.
    ''' </summary>
    Public Function GetMaxRestriction() As String
        Dim strRestriction As String
        Dim strUser As String
        Dim intMaxSort As Integer
        Dim cnnData As OleDbConnection
        Dim cmdData As OleDbCommand
    
        strUser = System.Environment.UserName
        strRestriction = GetRestriction(strUser)
        ' A user without an own entry falls back to the "*" entry, which applies to everyone else.
        If strRestriction Is Nothing Then
            strRestriction = GetRestriction("*")
        End If

        If Not strRestriction Is Nothing Then
            cnnData = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
            cnnData.Open()

            cmdData = cnnData.CreateCommand()
            cmdData.Connection = cnnData
            ' An empty restriction selects the largest intSort in the table. A named one looks up
            ' that certification's intSort through a parameter.
            If strRestriction <> "" Then
                cmdData.CommandText = "SELECT intSort FROM tblCertifications WHERE nvcName = ?"
                cmdData.Parameters.Add(New OleDbParameter("nvcName", strRestriction))
            Else
                cmdData.CommandText = "SELECT intSort FROM tblCertifications ORDER BY intSort DESC;"
            End If
            ' ExecuteScalar takes the first column of the first row, which for the DESC query is
            ' the maximum. An unknown certification name returns Nothing, which becomes 0, so the
            ' method returns "0".
            intMaxSort = cmdData.ExecuteScalar()

            cnnData.Close()

            Return CStr(intMaxSort)
        Else
            Return CStr(10)
        End If
    End Function

    ''' <summary>
    ''' Same user-then-"*" lookup as GetMaxRestriction, but it returns the certification name
    ''' itself. It gives "" both when no entry exists and when the entry's value is empty.
    ''' </summary>
    Public Function GetMaxRestrictionString() As String
        Dim strRestriction As String
        Dim strUser As String

        strUser = System.Environment.UserName
        strRestriction = GetRestriction(strUser)
        If strRestriction Is Nothing Then
            strRestriction = GetRestriction("*")
        End If

        If Not strRestriction Is Nothing Then
            Return strRestriction
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Lists the devices under the MediaCenterPeripheral\DeviceTable key. Each becomes a JavaScript
    ''' array literal new Array('name','user'), and the literals are joined by "|". The result is ""
    ''' when the key is missing or has no subkeys.
    ''' </summary>
    Public Function GetExtenderDevices() As String
        Dim regLocal As RegistryKey = Registry.LocalMachine
        Dim regRoot As RegistryKey
        Dim regDevice As RegistryKey
        Dim strKey As String
        Dim strOutput As String
        Dim strUser As String
        Dim strFriendlyName As String
        Dim strResult As String

        regRoot = regLocal.OpenSubKey("Software\Microsoft\MediaCenterPeripheral\DeviceTable")
        If Not regRoot Is Nothing Then
            For Each strKey In regRoot.GetSubKeyNames()
                regDevice = regRoot.OpenSubKey(strKey)
                ' DvcFN supplies the friendly name and DvcUserAcct the account. Both go through
                ' EscapeJavaScript before being quoted.
                strFriendlyName = regDevice.GetValue("DvcFN")
                strUser = regDevice.GetValue("DvcUserAcct")
                strResult = "new Array('" & EscapeJavaScript(strFriendlyName) & "','" & EscapeJavaScript(strUser) & "')"

                strOutput = strOutput & strResult & "|"
            Next
        End If

        If strOutput <> "" Then
            Return Mid(strOutput, 1, Len(strOutput) - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Shared helper for InitializeLocalization. It returns the config's Language value, or "en"
    ''' when the key or its value attribute is missing.
    ''' </summary>
    Private Shared Function LocalizationLanguage()
        Dim xmlConfiguration As New XmlDocument
        Dim xmlItem As XmlNode

        ' load document
        xmlConfiguration.XmlResolver = Nothing
        xmlConfiguration.Load(GetInstallPath() & "mymovies.exe.config")

        ' get configuration item
        xmlItem = xmlConfiguration.SelectSingleNode("configuration/appSettings/add[@key = 'Language']")
        If Not xmlItem Is Nothing Then
            Return GetNodeAttribute(xmlItem, "value", "en")
        Else
            Return "en"
        End If
    End Function

End Class
