' Windows Media Center add-in entry point that decides, on each launch, whether the library
' interface may open and which page it opens on. Initialize keeps the host's entry point info so
' Launch can read its "context" key. Launch then checks the installation's license or logged-in
' user, sets the backdrop quality from the user's points, can wake a remote database server, and
' checks the database connection, schema version and file storage before it creates an Application
' on a page chosen by context. The PlayDisc context skips every database and storage step and
' hands the disc to the host's player or to a registered AutoPlay application. Uninitialize uses
' the objApplication that Launch left behind to close a disc copy and cancel a transcode.
Imports Microsoft.MediaCenter
Imports Microsoft.MediaCenter.UI
Imports Microsoft.MediaCenter.Hosting
Imports System.Threading
Imports System.Management
Imports Microsoft.Win32
Imports System.Net.NetworkInformation
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Diagnostics
Imports System.IO
Imports System.Drawing
Imports System.Web.HttpUtility
Imports System.Text

Public Class MyAddIn
    Implements IAddInModule
    Implements IAddInEntryPoint

    ''' <summary>
    ''' Page session handed to each new Application; Launch replaces it together with objApplication
    ''' every time it opens a page.
    ''' </summary>
    Private objSession As ExtendedHistoryOrientedPageSession

    ''' <summary>
    ''' Application created by the most recent Launch that reached a page. It stays Nothing until
    ''' then, which is why Uninitialize and the end of Launch test it before use. A dialog-only
    ''' branch leaves any earlier value in place.
    ''' </summary>
    Private objApplication As Application

    ''' <summary>
    ''' When set, Open and Close bracket the file storage check in Launch so Directory.Exists runs
    ''' under that identity; while Nothing, no impersonation step is taken.
    ''' </summary>
    Private objImpersonation As Impersonation = Nothing

    ''' <summary>
    ''' Dictionaries saved by Initialize. Launch reads only the "context" key of
    ''' entryPointInfoLaunch, so Initialize must run first; otherwise every launch falls through to
    ''' the default main-menu path.
    ''' </summary>
    Private appInfoLaunch As Dictionary(Of String, Object)
    Private entryPointInfoLaunch As Dictionary(Of String, Object)

    ''' <summary>
    ''' Keeps references to the host's application and entry point dictionaries for Launch; nothing
    ''' is validated here.
    ''' </summary>
    Sub Initialize(ByVal appInfo As System.Collections.Generic.Dictionary(Of String, Object), ByVal entryPointInfo As System.Collections.Generic.Dictionary(Of String, Object)) Implements Microsoft.MediaCenter.Hosting.IAddInModule.Initialize
        Common.WriteLog("MCML.Launch.Initialize", LogLevel.Debug, "log.txt", True)

        appInfoLaunch = appInfo
        entryPointInfoLaunch = entryPointInfo
    End Sub

    ''' <summary>
    ''' Runs when the host unloads the add-in. The refresh-rate revert flag is written first and
    ''' unconditionally. After that, any disc copy held by objApplication is closed and then
    ''' disposed, and a running transcode is cancelled. Transcoder(False) is called twice, once to
    ''' test for Nothing and once to cancel. Any exception goes to
    ''' Application.Current.CaughtException instead of reaching the host.
    ''' </summary>
    Sub Uninitialize() Implements Microsoft.MediaCenter.Hosting.IAddInModule.Uninitialize
        Try
            Common.SetUserConfiguration("AutomaticRefreshRateRevertRequired", 1, "MCML Interface", True, Nothing, False)

            If Not objApplication Is Nothing Then
                If Not objApplication.CopyDisc Is Nothing Then
                    objApplication.CopyDisc.Close()
                    objApplication.CopyDisc.Dispose()
                End If

                If Not objApplication.PlayControl Is Nothing Then
                    If Not objApplication.PlayControl.Transcoder(False) Is Nothing Then
                        objApplication.PlayControl.Transcoder(False).Cancel()
                    End If
                End If
            End If
        Catch e As Exception
            Application.Current.CaughtException(e)
        End Try
    End Sub

    ''' <summary>
    ''' Each early Exit Sub leaves without a new Application, usually after a dialog. Exceptions
    ''' raised inside the Try go to Application.Current.CaughtException, so the host never sees
    ''' them. Later steps depend on earlier ones: the version checks use the connection opened
    ''' before them, and navigation assumes that the storage and refresh-rate checks passed.
    ''' </summary>
    Sub Launch(ByVal host As AddInHost) Implements Microsoft.MediaCenter.Hosting.IAddInEntryPoint.Launch
        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name, LogLevel.Debug, "log.txt", True)

        Try
            Dim strContext As String = Nothing
            Dim objConn As DbConnection
            Dim strServer As String
            Dim objMD5Encryption As MD5Encryption
            Dim blnConnected As Boolean
            Dim colMACAddress As List(Of MACAddress)

            ' A missing dictionary or a missing "context" key leaves strContext as Nothing. VB
            ' compares Nothing as an empty string, so it differs from "PlayDisc" and from every
            ' Case label: that launch runs all the checks and ends at the main menu.
            If Not entryPointInfoLaunch Is Nothing Then
                If entryPointInfoLaunch.ContainsKey("context") Then
                    strContext = entryPointInfoLaunch("context").ToString
                End If
            Else
                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - entryPointInfoLaunch is Nothing", LogLevel.Debug, "log.txt", True)
            End If

            Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Entry Point Context '" + strContext + "'", LogLevel.Debug, "log.txt", True)

            ' Installer installations need all three stored keys (LicenseKey, ActivationKey,
            ' ActivationCheck) to be non-empty; otherwise a not-activated dialog ends the launch.
            ' End-user installations are checked on the logged-in user instead.
            If Common.GrantedInstaller Then
                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Installation is an installer installation.", LogLevel.Debug, "log.txt", True)

                If Not CStr(Common.GetMachineConfiguration("LicenseKey", "", "")) = "" And _
                   Not CStr(Common.GetMachineConfiguration("ActivationKey", "", "")) = "" And _
                   Not CStr(Common.GetMachineConfiguration("ActivationCheck", "", "")) = "" Then
                    objMD5Encryption = New MD5Encryption

                    ' The LicenseKey is verified against fixed product strings in this order, and
                    ' the first match decides. Only the product 21 match shows a dialog and stops.
                    ' The product 20, 24, 26 and 28 matches only log, and a key that matches none
                    ' of them also carries on to the rest of Launch.
                    If objMD5Encryption.Verify("MmCSC-InstallerProduct20-MmCSC", CStr(Common.GetMachineConfiguration("LicenseKey", "", Nothing))) Then
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Installation is activated, and license is for product 20", LogLevel.Debug, "log.txt", True)
                    ElseIf objMD5Encryption.Verify("MmCSC-InstallerProduct21-MmCSC", CStr(Common.GetMachineConfiguration("LicenseKey", "", Nothing))) Then
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Installation is activated, but license is for product 21", LogLevel.Debug, "log.txt", True)

                        host.MediaCenterEnvironment.Dialog(Common.LocalizationString(51238), Common.LocalizationString(51239), _
                                                                       DialogButtons.Ok, 0, True)

                        Exit Sub
                    ElseIf objMD5Encryption.Verify("MmCSC-InstallerProduct24-MmCSC", CStr(Common.GetMachineConfiguration("LicenseKey", "", Nothing))) Then
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Installation is activated, and license is for product 24", LogLevel.Debug, "log.txt", True)
                    ElseIf objMD5Encryption.Verify("MmWIN-InstallerProduct26-MmWIN", CStr(Common.GetMachineConfiguration("LicenseKey", "", Nothing))) Then
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Installation is activated, and license is for product 26", LogLevel.Debug, "log.txt", True)
                    ElseIf objMD5Encryption.Verify("MmWIN-InstallerProduct28-MmWIN", CStr(Common.GetMachineConfiguration("LicenseKey", "", Nothing))) Then
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Installation is activated, and license is for product 28", LogLevel.Debug, "log.txt", True)
                    End If
                Else
                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Installation is not activated.", LogLevel.Debug, "log.txt", True)

                    host.MediaCenterEnvironment.Dialog(Common.LocalizationString(22456), Common.LocalizationString(50007), _
                                                           DialogButtons.Ok, 0, True)

                    Exit Sub
                End If
            Else
                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Installation is an end-user installation.", LogLevel.Debug, "log.txt", True)
                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - UserName is '" + Common.GetMachineConfiguration("UserName", "WebService", "").ToString + "'.", LogLevel.Debug, "log.txt", True)

                ' UserName is read from the WebService section with "" as its default, so an
                ' absent value and an empty one both show the not-logged-in dialog and stop the
                ' launch.
                If Common.GetMachineConfiguration("UserName", "WebService", "").ToString = "" Then
                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - There is no user logged in.", LogLevel.Debug, "log.txt", True)

                    host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50009), Common.LocalizationString(50008), _
                                                           DialogButtons.Ok, 0, True)

                    Exit Sub
                Else
                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - There is a user logged in.", LogLevel.Debug, "log.txt", True)
                End If
            End If

            ' Installer installations get 1080P when Backdrop-DisplayQuality is unset. End users
            ' are tiered by ContributionPoints plus PurchasePoints. A total of 1000 or more gives
            ' 1080P and 500 to 999 gives 720P, but either is written only when no value is stored
            ' yet. Below 500 the setting is cleared on every launch. Example: 300 + 250 = 550 sets
            ' 720P on a fresh profile but leaves an existing 1080P in place.
            If Common.GrantedInstaller Then
                If Common.GetUserConfiguration("Backdrop-DisplayQuality", "") Is Nothing Then
                    Common.SetUserConfiguration("Backdrop-DisplayQuality", "1080P", "", True)
                End If
            Else
                If CInt(Common.GetMachineConfiguration("ContributionPoints", "WebService", 0)) + _
                        CInt(Common.GetMachineConfiguration("PurchasePoints", "WebService", 0)) >= 1000 Then
                    If Common.GetUserConfiguration("Backdrop-DisplayQuality", "") Is Nothing Then
                        Common.SetUserConfiguration("Backdrop-DisplayQuality", "1080P", "", True)
                    End If
                ElseIf CInt(Common.GetMachineConfiguration("ContributionPoints", "WebService", 0)) + _
                    CInt(Common.GetMachineConfiguration("PurchasePoints", "WebService", 0)) >= 500 Then
                    If Common.GetUserConfiguration("Backdrop-DisplayQuality", "") Is Nothing Then
                        Common.SetUserConfiguration("Backdrop-DisplayQuality", "720P", "", True)
                    End If
                Else
                    Common.SetUserConfiguration("Backdrop-DisplayQuality", Nothing, "", True)
                End If
            End If

            If strContext <> "PlayDisc" Then
                strServer = CStr(Common.GetMachineConfiguration("Server", ""))

                If strServer.ToLower <> "LOCALHOST".ToLower And _
                    strServer.ToLower <> "127.0.0.1".ToLower And _
                    strServer.ToLower <> System.Environment.MachineName.ToLower Then
                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Server is on a remote host. Going through wake on lan to determine if it should be woken.", LogLevel.Debug, "log.txt", True)

                    ' Every stored MAC entry is examined, not just the first. Each entry whose
                    ' MachineName equals the server and whose WakeOn is "MyMoviesStart" gets its
                    ' own packet and its own wait. Entries with any other WakeOn value are logged
                    ' and skipped.
                    colMACAddress = Common.GetMACAddressCollection("SOFTWARE\My Movies\WakeOnLan", "CurrentUser")

                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Found " + CStr(colMACAddress.Count) + " addresses.", LogLevel.Debug, "log.txt", True)

                    For Each objMACAddress As MACAddress In colMACAddress
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Address '" + objMACAddress.Address + "'", LogLevel.Debug, "log.txt", True)
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Machine Name '" + objMACAddress.MachineName + "'", LogLevel.Debug, "log.txt", True)
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - WakeOn '" + objMACAddress.WakeOn + "'", LogLevel.Debug, "log.txt", True)

                        If objMACAddress.MachineName.ToLower = strServer.ToLower Then
                            Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Machine name matches our remote host.", LogLevel.Debug, "log.txt", True)

                            If objMACAddress.WakeOn = "MyMoviesStart" Then
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - WakeOn is set to MyMoviesStart. Waking.", LogLevel.Debug, "log.txt", True)

                                Dim objWakeOnLan As WakeOnLan = New WakeOnLan

                                Try
                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Sending packet.", LogLevel.Debug, "log.txt", True)
                                    ' A failed send is only logged, so the connection wait below
                                    ' still runs and can succeed if the server was already awake.
                                    objWakeOnLan.WakeMacAddress(objMACAddress.Address)
                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Packet sent.", LogLevel.Debug, "log.txt", True)
                                Catch ex As Exception
                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Sending packed failed '" + objMACAddress.Address + "'.", LogLevel.Debug, "log.txt", True)
                                End Try

                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Trying to connect.", LogLevel.Debug, "log.txt", True)

                                ' Reset for each matching MAC entry, so a second match also probes
                                ' the server. If the first wake worked, that probe normally opens
                                ' on its first try.
                                blnConnected = False

                                Dim objDateTime As Date = Now

                                ' Probes the server with a fresh connection built from
                                ' GetConnectionString(3, Nothing) once a second. It stops when one
                                ' opens or when ServerWakeTimeout seconds (default 120, read again
                                ' on each pass) have passed since the packet. Example: a server
                                ' that accepts on the fifth try ends the wait after four
                                ' one-second sleeps. A successful probe is closed at once, and the
                                ' real connection is made afterwards. Running out of time is not
                                ' treated as an error; the open attempt below decides.
                                While blnConnected = False And DateDiff(DateInterval.Second, objDateTime, Now) < CInt(Common.GetUserConfiguration("ServerWakeTimeout", "WakeOnLan", 120))
                                    Dim objConn2 As DbConnection

                                    objConn2 = DbProviderFactories.GetFactory(Common.GetDatabaseProviderName).CreateConnection()
                                    objConn2.ConnectionString = Common.GetConnectionString(3, Nothing)

                                    Try
                                        objConn2.Open()

                                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Connect successfull, disconnecting to continue to normal connection process.", LogLevel.Debug, "log.txt", True)

                                        objConn2.Close()

                                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Disconnected.", LogLevel.Debug, "log.txt", True)

                                        blnConnected = True
                                    Catch ex As Exception
                                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Connect failed, retrying in one second.", LogLevel.Debug, "log.txt", True)

                                        Thread.Sleep(1000)
                                    End Try
                                End While
                            Else
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - WakeOn is not set to MyMoviesStart. Ignoring.", LogLevel.Debug, "log.txt", True)
                            End If
                        End If
                    Next
                End If
            End If

            ' The connection whose state decides the rest of Launch is built with
            ' GetConnectionString(10, Nothing). For PlayDisc it is created but never opened.
            ' OpenConn failures are only logged; the State test below is what turns a failure into
            ' the connection-closed dialogs.
            objConn = DbProviderFactories.GetFactory(Common.GetDatabaseProviderName).CreateConnection()
            objConn.ConnectionString = Common.GetConnectionString(10, Nothing)

            If strContext <> "PlayDisc" Then
                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Opening database to check connection.", LogLevel.Debug, "log.txt", True)

                Try
                    Database.OpenConn(objConn, True)

                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Database open.", LogLevel.Debug, "log.txt", True)
                Catch ex As Exception
                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Database could not be opened.", LogLevel.Debug, "log.txt", True)
                End Try
            Else
                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - PlayDisc context, no need to check database.", LogLevel.Debug, "log.txt", True)
            End If

            ' From here the connection stays open until the version checks finish. Each Exit Sub
            ' inside the version checks closes it through Database.CloseConn first.
            If strContext = "PlayDisc" Or objConn.State = ConnectionState.Open Then
                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Connection Open", LogLevel.Debug, "log.txt", True)

                Dim intDatabaseVersion As Integer
                Dim intRequiredClientDatabaseVersion As Integer

                ' Loops only to re-read the versions after a successful upgrade. Continue While
                ' restarts it, and Exit While at the bottom leaves once the schema is no longer
                ' older. Both versions start at -1 so that PlayDisc, which reads neither, passes
                ' every check below.
                While True
                    intDatabaseVersion = -1
                    intRequiredClientDatabaseVersion = -1

                    If strContext <> "PlayDisc" Then
                        intDatabaseVersion = Common.GetDatabaseVersion(objConn)
                        intRequiredClientDatabaseVersion = Common.GetRequiredClientDatabaseVersion(objConn)
                    End If

                    If strContext <> "PlayDisc" And intDatabaseVersion < Database.intCurrentDatabaseVersion Then
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Database version is lower than expected " + CStr(intDatabaseVersion) + " vs. " + CStr(Database.intCurrentDatabaseVersion) + ".", LogLevel.Debug, "log.txt", True)

                        ' Schemas above version 71 can be upgraded; version 71 or lower only gets
                        ' a dialog and the launch ends. The upgrade is automatic when
                        ' InstallationType is Standalone or ServerAndClient and the server is
                        ' local by the same three-name test as above. Any other setup asks the
                        ' user, and No closes the connection and stops. Example: a database at 80,
                        ' below the expected version, on a local Standalone install upgrades
                        ' silently, and then the loop re-reads the versions.
                        If intDatabaseVersion > 71 Then
                            strServer = CStr(Common.GetMachineConfiguration("Server", ""))

                            Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Server '" + strServer + "'.", LogLevel.Debug, "log.txt", True)
                            Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Installation Type '" + Common.GetMachineConfiguration("InstallationType", "", "").ToString + "'.", LogLevel.Debug, "log.txt", True)

                            If (CStr(Common.GetMachineConfiguration("InstallationType", "", "")) = "Standalone" Or _
                               CStr(Common.GetMachineConfiguration("InstallationType", "", "")) = "ServerAndClient") And _
                               (strServer.ToLower = "LOCALHOST".ToLower Or _
                               strServer.ToLower = "127.0.0.1".ToLower Or _
                               strServer.ToLower = System.Environment.MachineName.ToLower) Then

                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Database is running on local machine. Upgrading it automatically.", LogLevel.Debug, "log.txt", True)
                            Else
                                If host.MediaCenterEnvironment.Dialog(Common.LocalizationString(51748), Common.LocalizationString(50680), _
                                        DialogButtons.No + DialogButtons.Yes, 0, True) = DialogResult.Yes Then
                                    Common.WriteLog("Collection.Load - User accepted to upgrade database.", LogLevel.Debug, "log.txt", True)
                                Else
                                    Common.WriteLog("Collection.Load - User declined to upgrade database.", LogLevel.Debug, "log.txt", True)

                                    Database.CloseConn(objConn, True)

                                    Exit Sub
                                End If
                            End If

                            ' UpgradeDatabase is called with Nothing. True repeats the loop, so
                            ' both versions are read again from the upgraded database; False shows
                            ' an upgrade-failed dialog and stops.
                            If Database.UpgradeDatabase(Nothing) = True Then
                                Continue While
                            Else
                                host.MediaCenterEnvironment.Dialog(Common.LocalizationString(22764), Common.LocalizationString(51631), _
                                       DialogButtons.Ok, 0, True)

                                Database.CloseConn(objConn, True)

                                Exit Sub
                            End If
                        Else
                            host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50016), Common.LocalizationString(50014), _
                                       DialogButtons.Ok, 0, True)

                            Database.CloseConn(objConn, True)

                            Exit Sub
                        End If
                    End If

                    Exit While
                End While

                ' The server can demand a newer client. If the required client database version is
                ' above this client's Database.intCurrentDatabaseVersion, or came back as -1, the
                ' connection is closed. The Application then opens only on an information page
                ' titled by context, followed by an immediate update check. Example: a required
                ' version of 95 against a client expecting 90 lands here.
                If strContext <> "PlayDisc" And (intRequiredClientDatabaseVersion > Database.intCurrentDatabaseVersion Or intRequiredClientDatabaseVersion = -1) Then
                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Required client database version is higher than what this client has.", LogLevel.Debug, "log.txt", True)

                    Database.CloseConn(objConn, True)

                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                    objSession = New ExtendedHistoryOrientedPageSession
                    objApplication = New Application(objSession, host)

                    Dim strTitle As String = Common.LocalizationString(51179)
                    ' The title falls back to the generic string for every context other than
                    ' Movies and TVSeries.
                    Select Case strContext
                        Case "Movies"
                            strTitle = Common.LocalizationString(50323)
                        Case "TVSeries"
                            strTitle = Common.LocalizationString(51181)
                    End Select

                    objApplication.GoToInformation(strTitle, Common.LocalizationString(51630))
                    objApplication.DirectCheckForUpdate()
                Else
                    ' The connection is needed only for the version checks, so it is closed before
                    ' the storage check. PlayDisc never opened it.
                    If strContext <> "PlayDisc" Then
                        Database.CloseConn(objConn, True)
                    End If

                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Checking if FileStorage is accessible.", LogLevel.Debug, "log.txt", True)

                    If Not objImpersonation Is Nothing Then
                        objImpersonation.Open()
                    End If

                    Dim blnFileStorageAccessible As Boolean = False

                    ' Storage counts as accessible only when Directory.Exists returns True for
                    ' Common.GetFilePath(). An exception during the check is logged and counts as
                    ' inaccessible. PlayDisc skips the check and always passes.
                    If strContext <> "PlayDisc" Then
                        Try
                            blnFileStorageAccessible = Directory.Exists(Common.GetFilePath())
                        Catch ex As Exception
                            Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Error checking if FileStorage is accesssible '" + ex.Message + "'.", LogLevel.Debug, "log.txt", True)
                        End Try
                    End If

                    If Not objImpersonation Is Nothing Then
                        objImpersonation.Close()
                    End If

                    If strContext = "PlayDisc" Or blnFileStorageAccessible Then
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - FileStorage is accessible.", LogLevel.Debug, "log.txt", True)

                        Dim blnRefreshRateWMCEnabled As Boolean = False

                        ' A refresh-rate conflict exists when Media Center's own
                        ' EnableRefreshRateChange registry value is 1 and this add-in's
                        ' AutomaticRefreshRateChanging setting is also 1. Setting
                        ' AutomaticRefreshRateIgnoreWMCSetting to anything but 0 skips the
                        ' registry read. A missing key counts as disabled.
                        If CInt(Common.GetUserConfiguration("AutomaticRefreshRateIgnoreWMCSetting", "MCML Interface", 0)) = 0 Then
                            Dim objRegistryKey As Microsoft.Win32.RegistryKey
                            objRegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Media Center\Settings\DisplayService", False)

                            If Not objRegistryKey Is Nothing Then
                                If CInt(objRegistryKey.GetValue("EnableRefreshRateChange", 0)) = 1 Then
                                    blnRefreshRateWMCEnabled = True
                                End If
                                objRegistryKey.Close()
                            End If
                        End If

                        If blnRefreshRateWMCEnabled Then
                            If CInt(Common.GetUserConfiguration("AutomaticRefreshRateChanging", "MCML Interface", 0)) = 1 Then
                                ' Yes hands the change to the helper. The task name is stored
                                ' through SetMyMoviesVariable, there is a 200 ms pause before it
                                ' is read back for the log, and the UAC helper executable in the
                                ' install path is started through the shell. Launch then exits
                                ' without opening any page, whether or not the process started. No
                                ' turns off this add-in's own refresh-rate changing, shows a
                                ' dialog, and lets the launch continue.
                                If host.MediaCenterEnvironment.Dialog(Common.LocalizationString(51789), Common.LocalizationString(51788), _
                                         DialogButtons.No + DialogButtons.Yes, 0, True) = DialogResult.Yes Then
                                    Common.SetMyMoviesVariable("MyMovies-UAC-Task", "DisableWMCRefreshRateChange")

                                    Thread.Sleep(200)

                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - MyMovies-UAC-Task set to 'DisableWMCRefreshRateChange'", LogLevel.Debug, "log.txt", True)
                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Check read of MyMovies-UAC-Task is '" + Common.GetMyMoviesVariable("MyMovies-UAC-Task").ToString + "'", LogLevel.Debug, "log.txt", True)

                                    Dim objProcessStartInfo As New ProcessStartInfo

                                    objProcessStartInfo.FileName = Common.GetInstallPath + "My Movies UAC.exe"
                                    objProcessStartInfo.UseShellExecute = True
                                    objProcessStartInfo.CreateNoWindow = True
                                    objProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden

                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Starting UAC process", LogLevel.Debug, "log.txt", True)

                                    Common.SetMyMoviesVariable("MyMovies-UAC-Task-Return", "")

                                    Dim blnFailed As Boolean = False

                                    Dim objProcess As Process

                                    Try
                                        objProcess = Process.Start(objProcessStartInfo)
                                    Catch ex As Exception
                                        blnFailed = True
                                    End Try

                                    Exit Sub
                                Else
                                    Common.SetUserConfiguration("AutomaticRefreshRateChanging", 0, "MCML Interface", True)

                                    host.MediaCenterEnvironment.Dialog(Common.LocalizationString(51790), Common.LocalizationString(51788), _
                                         DialogButtons.Ok, 0, True)
                                End If
                            End If
                        End If

                        ' EventHandling.Launched runs once the storage and refresh-rate checks
                        ' pass and before any context is handled, including PlayDisc and CopyDisc.
                        EventHandling.Launched()

                        ' Each page context below builds a new session and Application right
                        ' before it navigates. Branches that only show a dialog or play a disc
                        ' leave objApplication as it was.
                        Select Case strContext
                            Case "Media"
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - List type for media library is '" + Common.GetUserConfiguration("List-Type-MediaLibrary", "MCML Interface", "AllTitles").ToString + "'.", LogLevel.Debug, "log.txt", True)

                                ' For the Media, Movies and TVSeries contexts, the stored
                                ' List-Type setting (default AllTitles) picks the page. GenreList,
                                ' FilterList or CategoryList open the categories page for that
                                ' library, with the list type passed through; any other value
                                ' opens the library itself.
                                If Common.GetUserConfiguration("List-Type-MediaLibrary", "MCML Interface", "AllTitles").ToString = "GenreList" Or _
                                    Common.GetUserConfiguration("List-Type-MediaLibrary", "MCML Interface", "AllTitles").ToString = "FilterList" Or _
                                    Common.GetUserConfiguration("List-Type-MediaLibrary", "MCML Interface", "AllTitles").ToString = "CategoryList" Then

                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Going to 'Categories'.", LogLevel.Debug, "log.txt", True)

                                    objApplication.GoToCategories("MediaLibrary", Common.GetUserConfiguration("List-Type-MediaLibrary", "MCML Interface", "AllTitles").ToString)
                                Else
                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Going to 'Media'.", LogLevel.Debug, "log.txt", True)

                                    objApplication.GoToMedia()
                                End If
                            Case "Movies"
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - List type for movie library is '" + Common.GetUserConfiguration("List-Type-MovieLibrary", "MCML Interface", "AllTitles").ToString + "'.", LogLevel.Debug, "log.txt", True)

                                If Common.GetUserConfiguration("List-Type-MovieLibrary", "MCML Interface", "AllTitles").ToString = "GenreList" Or _
                                    Common.GetUserConfiguration("List-Type-MovieLibrary", "MCML Interface", "AllTitles").ToString = "FilterList" Or _
                                    Common.GetUserConfiguration("List-Type-MovieLibrary", "MCML Interface", "AllTitles").ToString = "CategoryList" Then

                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Going to 'Categories'.", LogLevel.Debug, "log.txt", True)

                                    objApplication.GoToCategories("MovieLibrary", Common.GetUserConfiguration("List-Type-MovieLibrary", "MCML Interface", "AllTitles").ToString)
                                Else
                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Going to 'Movies'.", LogLevel.Debug, "log.txt", True)

                                    objApplication.GoToMovieLibrary()
                                End If
                            Case "TVSeries"
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - List type for tv series library is '" + Common.GetUserConfiguration("List-Type-TVLibrary", "MCML Interface", "AllTitles").ToString + "'.", LogLevel.Debug, "log.txt", True)

                                If Common.GetUserConfiguration("List-Type-TVLibrary", "MCML Interface", "AllTitles").ToString = "GenreList" Or _
                                    Common.GetUserConfiguration("List-Type-TVLibrary", "MCML Interface", "AllTitles").ToString = "FilterList" Or _
                                    Common.GetUserConfiguration("List-Type-TVLibrary", "MCML Interface", "AllTitles").ToString = "CategoryList" Then

                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Going to 'Categories'.", LogLevel.Debug, "log.txt", True)

                                    objApplication.GoToCategories("TVLibrary", Common.GetUserConfiguration("List-Type-TVLibrary", "MCML Interface", "AllTitles").ToString)
                                Else
                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Going to 'TVSeries'.", LogLevel.Debug, "log.txt", True)

                                    objApplication.GoToTVLibrary()
                                End If
                            Case "Trailers"
                                ' Trailers are refused in offline mode (OfflineMode = 1): only a
                                ' dialog is shown and no new Application is created.
                                If CInt(Common.GetUserConfiguration("OfflineMode", "MCML Interface", 0)) <> 1 Then
                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                    objSession = New ExtendedHistoryOrientedPageSession
                                    objApplication = New Application(objSession, host)

                                    objApplication.GoToMovieTrailers()
                                Else
                                    host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50026), Common.LocalizationString(50025), _
                                            DialogButtons.Ok, 0, True)
                                End If
                            Case "Search"
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                ' Each search context opens the search page with a fixed scope
                                ' string: "" for plain Search, then Movies, TVSeries, Media,
                                ' MovieTrailers and Persons for the other contexts.
                                objApplication.GoToSearch("")
                            Case "SearchMovies"
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                objApplication.GoToSearch("Movies")
                            Case "SearchTVShows"
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                objApplication.GoToSearch("TVSeries")
                            Case "SearchMedia"
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                objApplication.GoToSearch("Media")
                            Case "SearchTrailers"
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                objApplication.GoToSearch("MovieTrailers")
                            Case "SearchPersons"
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                objApplication.GoToSearch("Persons")
                            Case "PlayDisc"
                                Dim blnDiscFound As Boolean = False
                                Dim strType As String = Nothing
                                Dim strDrive As String = Nothing
                                Dim strAppId As String = Nothing
                                Dim strEntryPointId As String = Nothing
                                ' DVDDrives returns drive names joined by "|". An empty string
                                ' skips the loop and leads straight to the no-disc dialog. Mounted
                                ' drives are ignored. A drive is tested as DVD, then HD DVD, then
                                ' Blu-ray, and a return of 0 from a check means valid.
                                Dim strDrives As String = Common.DVDDrives()

                                If strDrives <> "" Then
                                    For Each strDriveItem As String In strDrives.Split("|"c)
                                        If Not Common.IsDriveMounted(strDriveItem) Then
                                            Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Drive '" + strDriveItem + "' is not mounted", LogLevel.Debug, "log.txt", True)

                                            ' Each drive is typed on its own, so an empty drive
                                            ' does not keep the type of the drive before it.
                                            strType = Nothing
                                            If Common.IsValidDVD(strDriveItem) = 0 Then
                                                strType = "DVD"
                                            ElseIf Common.IsValidHDDVD(strDriveItem) = 0 Then
                                                strType = "HD DVD"
                                            ElseIf Common.IsValidBluRay(strDriveItem) = 0 Then
                                                strType = "Blu-ray"
                                            End If

                                            ' The loop does not stop at the first disc. Each valid
                                            ' drive overwrites strDrive and strType and runs its
                                            ' own player logic, so with two discs the last one
                                            ' decides strType and the dialogs after the loop.
                                            If Not strType Is Nothing Then
                                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Type in drive '" + strDriveItem + "' is '" + strType + "'", LogLevel.Debug, "log.txt", True)

                                                strDrive = strDriveItem
                                                blnDiscFound = True

                                                If strType = "DVD" Then
                                                    host.MediaCenterEnvironment.PlayMedia(MediaType.Dvd, "DVD://" + strDriveItem.TrimEnd("\"c) + "/VIDEO_TS", False)
                                                    host.MediaCenterEnvironment.MediaExperience.GoToFullScreen()
                                                Else
                                                    Dim objRegistryKey As Microsoft.Win32.RegistryKey = Nothing

                                                    If strType = "Blu-ray" Then
                                                        ' HD DVD and Blu-ray need a player registered under
                                                        ' Media Center's AutoPlay category for that disc
                                                        ' type. When that key is missing, a fixed list of
                                                        ' applications is tried instead.
                                                        objRegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Media Center\Extensibility\Categories\AutoPlay\Blu-ray", False)
                                                    ElseIf strType = "HD DVD" Then
                                                        objRegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Media Center\Extensibility\Categories\AutoPlay\HD DVD", False)
                                                    End If

                                                    If Not objRegistryKey Is Nothing Then
                                                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - AutoPlay key found", LogLevel.Debug, "log.txt", True)

                                                        ' Among the AutoPlay handlers, the one with the
                                                        ' largest TimeStamp wins, and a missing TimeStamp
                                                        ' counts as 1. Handlers whose AppId contains the
                                                        ' listed id are skipped. The test is strictly
                                                        ' greater, so a tie keeps the earlier subkey.
                                                        ' Example: handlers stamped 5, missing and 9 move
                                                        ' the maximum from 0 to 5, leave it there, then take
                                                        ' 9. The winning subkey's name becomes the entry
                                                        ' point id.
                                                        Dim longMaxRegKeyTimeStamp As Long = 0

                                                        For Each strRegKey As String In objRegistryKey.GetSubKeyNames
                                                            Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Key '" + strRegKey + "' found", LogLevel.Debug, "log.txt", True)

                                                            Dim objAutoPlayRegistryKey As Microsoft.Win32.RegistryKey = objRegistryKey.OpenSubKey(strRegKey, False)

                                                            ' A handler without an AppId can't be launched, so it is
                                                            ' passed over like a missing key.
                                                            If Not objAutoPlayRegistryKey Is Nothing AndAlso Not objAutoPlayRegistryKey.GetValue("AppId") Is Nothing Then
                                                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - AutoPlayKey found", LogLevel.Debug, "log.txt", True)

                                                                If objAutoPlayRegistryKey.GetValue("AppId").ToString.IndexOf("8cab995a-5eef-4ea3-8b77-5c2e1c537c71") <= -1 Then
                                                                    If CLng(objAutoPlayRegistryKey.GetValue("TimeStamp", 1)) > longMaxRegKeyTimeStamp Then
                                                                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - TimeStamp is never", LogLevel.Debug, "log.txt", True)

                                                                        longMaxRegKeyTimeStamp = CLng(objAutoPlayRegistryKey.GetValue("TimeStamp", 1))
                                                                        strAppId = objAutoPlayRegistryKey.GetValue("AppId").ToString
                                                                        strEntryPointId = strRegKey

                                                                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - AppId '" + strAppId + "', EntryPoint '" + strEntryPointId + "'", LogLevel.Debug, "log.txt", True)
                                                                    Else
                                                                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - TimeStamp is not never", LogLevel.Debug, "log.txt", True)
                                                                    End If
                                                                Else
                                                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - AppId is My Movies copy, ignoring.", LogLevel.Debug, "log.txt", True)
                                                                End If
                                                            Else
                                                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - AutoPlayKey key not found", LogLevel.Debug, "log.txt", True)
                                                            End If
                                                        Next
                                                    Else
                                                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - AutoPlay key not found. Checking if applications is installed.", LogLevel.Debug, "log.txt", True)

                                                        Dim objRegistryKeyTotalMediaTheatre6 As Microsoft.Win32.RegistryKey
                                                        Dim objRegistryKeyTotalMediaTheatre5 As Microsoft.Win32.RegistryKey
                                                        Dim objRegistryKeyPowerDVD11 As Microsoft.Win32.RegistryKey

                                                        ' The fallback checks three application ids under
                                                        ' Media Center's Extensibility\Applications in a
                                                        ' fixed order. The first one installed is used, with
                                                        ' a fixed entry point id. Only the third also calls
                                                        ' SetPowerDVDLaunchDrive, which writes this drive's
                                                        ' number to that application's settings.
                                                        objRegistryKeyTotalMediaTheatre6 = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Media Center\Extensibility\Applications\{c1119110-1a3b-454e-8f0a-8a757742ab3c}")

                                                        If Not objRegistryKeyTotalMediaTheatre6 Is Nothing Then
                                                            Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Total Media Theatre 6 was installed.", LogLevel.Debug, "log.txt", True)

                                                            strAppId = "c1119110-1a3b-454e-8f0a-8a757742ab3c"
                                                            strEntryPointId = "00cbe47e-a391-42ff-a4bc-d3f49d62b459"
                                                        Else
                                                            objRegistryKeyTotalMediaTheatre5 = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Media Center\Extensibility\Applications\{7daaa962-7ac6-41c8-b224-3979b6a295e0}")

                                                            If Not objRegistryKeyTotalMediaTheatre5 Is Nothing Then
                                                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Total Media Theatre 5 was installed.", LogLevel.Debug, "log.txt", True)

                                                                strAppId = "7daaa962-7ac6-41c8-b224-3979b6a295e0"
                                                                strEntryPointId = "67311878-8cef-45cf-88cf-135157aa3343"
                                                            Else
                                                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Total Media Theatre 5 was not installed.", LogLevel.Debug, "log.txt", True)

                                                                objRegistryKeyPowerDVD11 = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Media Center\Extensibility\Applications\{2905A96B-680A-48ca-A8DA-CF21C3997BB4}")

                                                                If Not objRegistryKeyPowerDVD11 Is Nothing Then
                                                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - PowerDVD 11 was installed.", LogLevel.Debug, "log.txt", True)

                                                                    strAppId = "2905A96B-680A-48ca-A8DA-CF21C3997BB4"
                                                                    strEntryPointId = "2905A96B-680A-48ca-A8DA-CF21C3997BB4"

                                                                    SetPowerDVDLaunchDrive(strDriveItem)
                                                                Else
                                                                    Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - PowerDVD 11 was not installed.", LogLevel.Debug, "log.txt", True)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Else
                                            Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Drive '" + strDriveItem + "' is mounted, ignoring it", LogLevel.Debug, "log.txt", True)
                                        End If
                                    Next
                                End If

                                ' If no unmounted drive held a valid disc, a dialog is shown and
                                ' the launch stops. With a disc, a player is launched only when
                                ' both ids are known; they are parsed with System.Guid and passed
                                ' with an empty parameter array. A bad id or a failed launch shows
                                ' a fixed English dialog naming the disc type and reports the
                                ' exception.
                                If Not blnDiscFound Then
                                    host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50028), Common.LocalizationString(50027), _
                                            DialogButtons.Ok, 0, True)

                                    Exit Sub
                                Else
                                    If Not strAppId Is Nothing And Not strEntryPointId Is Nothing Then
                                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Launching Application Id '" + strAppId + "', Entry Point Id '" + strEntryPointId + "'", LogLevel.Debug, "log.txt", True)

                                        Try
                                            Dim objArrayList As ArrayList = New ArrayList

                                            host.MediaCenterEnvironment.LaunchEntryPoint(New System.Guid(strAppId), _
                                                                                         New System.Guid(strEntryPointId), _
                                                                                         objArrayList.ToArray)
                                        Catch ex As Exception
                                            host.MediaCenterEnvironment.Dialog("My Movies failed to launch the integrated player for " + strType + ".", "Launch Failed", _
                                                    DialogButtons.Ok, 0, True)

                                            Application.Current.CaughtException(ex)
                                        End Try
                                    Else
                                        ' When no player ids were found for HD DVD or Blu-ray, a
                                        ' player-missing dialog for that type is shown. A DVD
                                        ' falls through without a dialog because it has already
                                        ' started playing.
                                        If strType = "HD DVD" Then
                                            host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50030), Common.LocalizationString(50029), _
                                                    DialogButtons.Ok, 0, True)

                                            Exit Sub
                                        ElseIf strType = "Blu-ray" Then
                                            host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50031), Common.LocalizationString(50029), _
                                                    DialogButtons.Ok, 0, True)

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            Case "CopyDisc"
                                Dim objCopyDisc As New CopyDisc
                                Dim intPoints As Integer = 0

                                ' Copying requires 1250 points. ConfirmPoints receives intPoints,
                                ' and the refusal dialog shows its value after the call next to
                                ' the 1250 threshold. After that, both a disc and the copy service
                                ' must be present before an Application opens on the copy page
                                ' with this CopyDisc.
                                If Common.ConfirmPoints(1250, intPoints, True, True) Then
                                    If objCopyDisc.IsDiscFound Then
                                        If objCopyDisc.IsServiceRunning Then
                                            objSession = New ExtendedHistoryOrientedPageSession
                                            objApplication = New Application(objSession, host)

                                            objApplication.GoToCopyDisc(Nothing, objCopyDisc)
                                        Else
                                            host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50034), Common.LocalizationString(50033), _
                                                        DialogButtons.Ok, 0, True)
                                        End If
                                    Else
                                        host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50035), Common.LocalizationString(50000), _
                                                    DialogButtons.Ok, 0, True)
                                    End If
                                Else
                                    host.MediaCenterEnvironment.Dialog(String.Format(Common.LocalizationString(50453), intPoints), _
                                                    String.Format(Common.LocalizationString(50454), 1250), _
                                                    DialogButtons.Ok, 0, True)
                                End If
                            Case "Persons"
                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Creating application.", LogLevel.Debug, "log.txt", True)

                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Going to person library.", LogLevel.Debug, "log.txt", True)

                                objApplication.GoToPersons()
                            Case Else
                                objSession = New ExtendedHistoryOrientedPageSession
                                objApplication = New Application(objSession, host)

                                objApplication.GoToMainMenu()
                        End Select

                        ' Wake-on-LAN, the update check and the points check run in this order
                        ' whenever objApplication is set. That includes a value left by an earlier
                        ' launch, so a dialog-only branch can still trigger them.
                        If Not objApplication Is Nothing Then
                            objApplication.WakeOnLan()
                            objApplication.CheckForUpdate()
                            objApplication.CheckPoints()
                        End If
                    Else
                        Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - FileStorage location does not exist", LogLevel.Debug, "log.txt", True)

                        ' Which storage message appears depends on the host's capabilities: a host
                        ' without "console" but with "video" gets one text, and every other
                        ' combination gets the other. Both end the launch.
                        If Not host.MediaCenterEnvironment.Capabilities.ContainsKey("console") And _
                            host.MediaCenterEnvironment.Capabilities.ContainsKey("video") Then
                            host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50019), Common.LocalizationString(50017), _
                                           DialogButtons.Ok, 0, True)

                            Exit Sub
                        Else
                            host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50018), Common.LocalizationString(50017), _
                                           DialogButtons.Ok, 0, True)

                            Exit Sub
                        End If
                    End If
                End If
            Else
                Common.WriteLog("MCML.Launch.Launch." + Thread.CurrentThread.Name + " - Connection Closed", LogLevel.Debug, "log.txt", True)

                ' Uses the same capability test as the storage case, with the connection-closed
                ' texts. It is reached only when the connection did not open and the context is
                ' not PlayDisc.
                If Not host.MediaCenterEnvironment.Capabilities.ContainsKey("console") And _
                    host.MediaCenterEnvironment.Capabilities.ContainsKey("video") Then
                    host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50021), Common.LocalizationString(50020), _
                                           DialogButtons.Ok, 0, True)

                    Exit Sub
                Else
                    host.MediaCenterEnvironment.Dialog(Common.LocalizationString(50022), Common.LocalizationString(50020), _
                                           DialogButtons.Ok, 0, True)

                    Exit Sub
                End If
            End If
        Catch e As Exception
            Application.Current.CaughtException(e)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the drive's zero-based index to the UIFocusCDDrive value under that application's
    ''' HKEY_CURRENT_USER key. An empty argument falls back to the first physical optical drive
    ''' letter. "dvd:" and "/" are stripped before the letter is read. Every failure, such as the
    ''' key being absent or nothing left after stripping, is caught and only logged.
    ''' </summary>
    Private Sub SetPowerDVDLaunchDrive(ByVal strDrive As String)
        Common.WriteLog("MCML.Launch.SetPowerDVDLaunchDrive - " + strDrive, LogLevel.Debug, "log.txt", True)

        Try
            If String.IsNullOrEmpty(strDrive) Then
                strDrive = OpticalDriveInfo.GetFirstPhysicalOpticalDriveLetter
            End If

            strDrive = strDrive.Replace("dvd:", "")
            strDrive = strDrive.Replace("/", "")

            Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(strDrive)
            ' The index is the first character's ASCII code minus 65, so an uppercase letter is
            ' expected: "E:\" gives 69 - 65 = 4, while a lowercase "e" would give 36.
            Dim intDriveNumber As Integer = bytes(0) - 65

            ' OpenSubKey returns Nothing when the key does not exist. SetValue then throws, the
            ' Catch below logs it, and no key or value is created.
            Using objRegistryKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Cyberlink\PowerDVD11", True)
                objRegistryKey.SetValue("UIFocusCDDrive", intDriveNumber)
            End Using

            Common.WriteLog("MCML.Launch.SetPowerDVDLaunchDrive - UIFocusCDDrive set to drive number '" + CStr(intDriveNumber) + "'", LogLevel.Debug, "log.txt", True)
        Catch ex As Exception
            Common.WriteLog("MCML.Launch.SetPowerDVDLaunchDrive - Exception '" + ex.Message + "'", LogLevel.Debug, "log.txt", True)
        End Try
    End Sub
End Class
