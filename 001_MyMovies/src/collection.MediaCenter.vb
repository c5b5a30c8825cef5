' Manages this program's Windows Media Center entries under HKEY_LOCAL_MACHINE: it checks and
' removes an AutoPlay copy handler, and adds, removes and checks a Start Menu application link. It
' also reads per-user Media Center settings and queries the Jet database file mymovies.mdb, whose
' folder comes from the registry. It launches outside programs on worker threads. One is an
' external player; when it exits, ehshell.exe is started again and the shared
' bolExternalPlayerExited flag is set. The other is a disc-image tool, run first with an unmount
' and then with a mount command. The thread procedures are Shared and take no arguments, so the
' Shared path and argument fields must be set before each thread starts.
#Region "Imports"

Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Threading
Imports System.Globalization
Imports System.Management
Imports System.Web.HttpUtility
Imports System.IO

#End Region 

Partial Public Class collection

	#Region "Class variables"

	''' <summary>
	''' Path of the image file from the latest MountISOFile call, read later by MountDaemonThread;
	''' being Shared, one value serves every instance.
	''' </summary>
	Private Shared strDaemonMountFile As String
	''' <summary>
	''' Player arguments built by StartExternalPlayer and read by ExternalPlayerThread; once
	''' formatted, they already contain the quoted file name.
	''' </summary>
	Private Shared strExternalPlayerParms As String

	#End Region

	#Region "Public Functions"

	''' <summary>
	''' Takes down the copy AutoPlay handler in two independent steps: removing its event
	''' registration, then removing its handler key. A missing key at any level just skips that
	''' step. The keys are opened writable, so opening them can throw out of this method, while
	''' failures inside the Try blocks are ignored.
	''' </summary>
	Public Sub UnregisterCopy()

		Dim regLocal As RegistryKey = Registry.LocalMachine
		Dim regMediaCenter As RegistryKey
		Dim regAutoPlay As RegistryKey

		regMediaCenter = regLocal.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center")

		If Not regMediaCenter Is Nothing Then

			regAutoPlay = regMediaCenter.OpenSubKey("AutoPlayHandlers", True)

			If Not regAutoPlay Is Nothing Then

				dim regEventHandlers As RegistryKey = regAutoPlay.OpenSubKey("EventHandlers", True)

				If Not regEventHandlers is nothing then

					dim regDVDArrival as RegistryKey = regEventHandlers.OpenSubKey("PlayDVDMovieOnArrival", True)
					
					if Not regDVDArrival Is nothing Then

						' DeleteValue throws when the value is absent, so an already removed
						' registration lands in the empty Catch.
						Try
							regDVDArrival.DeleteValue("MyMoviesCopy")
						Catch ex As Exception
				
						End Try

					End If

				End If

				Dim regHandlers As RegistryKey = regAutoPlay.OpenSubKey("Handlers", True)

				If Not regHandlers Is Nothing Then
					Dim regCopyHandler As RegistryKey = regHandlers.OpenSubKey("MyMoviesCopy", True)
					If Not regCopyHandler Is Nothing Then
						' If Action or InvokeMCL is absent, DeleteValue throws and the later steps
						' are skipped, leaving the handler key in place.
						Try
							regCopyHandler.DeleteValue("Action")
							regCopyHandler.DeleteValue("InvokeMCL")
							' The key is closed before its parent deletes it; DeleteSubKey removes
							' only a key without subkeys.
							regCopyHandler.Close()
							regHandlers.DeleteSubKey("MyMoviesCopy")
						Catch ex As Exception
						End Try
					End If
				End If

			End If

		End If

	End Sub

	''' <summary>
	''' Walks the same key path as UnregisterCopy and returns True only when Handlers\MyMoviesCopy
	''' exists. Each missing level logs its own message and falls through to the single False
	''' return.
	''' </summary>
	Public Function CheckCopy() As Boolean

		WriteLog("CheckCopy")

		Dim regLocal As RegistryKey = Registry.LocalMachine
		Dim regMediaCenter As RegistryKey
		Dim regAutoPlay As RegistryKey

		regMediaCenter = regLocal.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center")

		If Not regMediaCenter Is Nothing Then

			regAutoPlay = regMediaCenter.OpenSubKey("AutoPlayHandlers", True)

			If Not regAutoPlay Is Nothing Then

				dim regHandlers As RegistryKey = regAutoPlay.OpenSubKey("Handlers", True)

				If Not regHandlers Is nothing Then

					Dim regCopyHandler As RegistryKey = regHandlers.OpenSubKey("MyMoviesCopy", True)

					If Not regCopyHandler Is Nothing Then
							
						WriteLog("CheckCopy - Return True")

						Return True

					Else
					
						WriteLog("CheckCopy - MyMoviesCopy Key Missing")

					End If

				Else

					WriteLog("CheckCopy - Handlers Key Missing")

				End If

			Else

				WriteLog("CheckCopy - AutoPlay Key Missing")

			End If

		Else

			WriteLog("CheckCopy - Media Center Key Missing")

		End If

		WriteLog("CheckCopy - Return False")

		Return False

	End Function

	''' <summary>
	''' Opens or creates each parent key in turn, then writes an application key under Applications
	''' and an entry under Categories\Start Menu. Nothing happens when the Media Center key itself
	''' is absent. CreateSubKey opens an existing key, so repeated calls overwrite the same values
	''' rather than adding entries.
	''' </summary>
	Public Sub RegisterStartMenuLink()

		Dim strMyMovies As String = LocalizationString(99998)

		Dim regLocal As RegistryKey = Registry.LocalMachine
		Dim regMediaCenter As RegistryKey
		Dim regExtensibility As RegistryKey
		Dim regApplications As RegistryKey
		Dim regCategories As RegistryKey
		Dim regStartMenu As RegistryKey

		regMediaCenter = regLocal.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center")

		If Not regMediaCenter Is Nothing Then

			regExtensibility = regMediaCenter.OpenSubKey("Extensibility", True)
			If regExtensibility Is Nothing Then
				regExtensibility = regMediaCenter.CreateSubKey("Extensibility")
			End If

			If Not regExtensibility Is Nothing Then

				regApplications = regExtensibility.OpenSubKey("Applications", True)
				If regApplications Is Nothing Then
					regApplications = regExtensibility.CreateSubKey("Applications")
				End If

				regCategories = regExtensibility.OpenSubKey("Categories", True)
				If regCategories Is Nothing Then
					regCategories = regExtensibility.CreateSubKey("Categories")
				End If

				If Not regCategories Is Nothing Then
					regStartMenu = regCategories.OpenSubKey("Start Menu", True)
					If regStartMenu Is Nothing Then
						regStartMenu = regCategories.CreateSubKey("Start Menu")
					End If
				End If

				' If Categories could not be opened or created, regStartMenu stays Nothing and nothing
				' is written.
				If Not regApplications Is Nothing And Not regStartMenu Is Nothing Then

					' UnregisterStartMenuLink and CheckStartMenuLink look up this same GUID, so
					' all three places must change together.
					Dim regApplication As RegistryKey = regApplications.CreateSubKey("{efaec6d1-c426-4be7-8882-c6d807304cdb}")
					regApplication.SetValue("Title", strMyMovies)
					regApplication.SetValue("Description", strMyMovies)
					regApplication.SetValue("CompanyName", "Example Vendor")

					dim regStartMenuEntry As RegistryKey = regStartMenu.CreateSubKey("{b0905d9b-6e1e-4052-b4c8-a37e6d04ba9d}")
					' AppId must equal the name of the application key created above; it ties this
					' menu entry to that application.
					regStartMenuEntry.SetValue("AppId", "{efaec6d1-c426-4be7-8882-c6d807304cdb}")
					regStartMenuEntry.SetValue("Title", strMyMovies)
					regStartMenuEntry.SetValue("Subtitle", strMyMovies)
					regStartMenuEntry.SetValue("Description", strMyMovies)
					' GetInstallPath is concatenated directly, so InstallPath needs a trailing
					' separator: "C:\App\" gives "C:\App\movies.htm".
					regStartMenuEntry.SetValue("Url", GetInstallPath() & "movies.htm")
					regStartMenuEntry.SetValue("ThumbnailUrl", GetInstallPath() & "mymovies.png")
					regStartMenuEntry.SetValue("ImageUrl", GetInstallPath() & "mymovies.png")
					regStartMenuEntry.SetValue("BackgroundColor", "RGB(15,74,150)")
					' SetValue with a String stores a text value, so this is written as the
					' literal text shown.
					regStartMenuEntry.SetValue("TimeStamp", "DWORD:086f4354")

				End If
	
			End If

		End If

	End Sub

	''' <summary>
	''' Builds the same key chain as RegisterStartMenuLink, creating missing parents. It then
	''' deletes the two GUID keys. DeleteSubKey throws on a missing key, so each delete has its own
	''' Try and one absent entry does not stop the other.
	''' </summary>
	Public Sub UnregisterStartMenuLink()

		Dim regLocal As RegistryKey = Registry.LocalMachine
		Dim regMediaCenter As RegistryKey
		Dim regExtensibility As RegistryKey
		Dim regApplications As RegistryKey
		Dim regCategories As RegistryKey
		Dim regStartMenu As RegistryKey

		regMediaCenter = regLocal.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center")

		If Not regMediaCenter Is Nothing Then

			regExtensibility = regMediaCenter.OpenSubKey("Extensibility", True)
			If regExtensibility Is Nothing Then
				regExtensibility = regMediaCenter.CreateSubKey("Extensibility")
			End If

			If Not regExtensibility Is Nothing Then

				regApplications = regExtensibility.OpenSubKey("Applications", True)
				If regApplications Is Nothing Then
					regApplications = regExtensibility.CreateSubKey("Applications")
				End If

				regCategories = regExtensibility.OpenSubKey("Categories", True)
				If regCategories Is Nothing Then
					regCategories = regExtensibility.CreateSubKey("Categories")
				End If

				If Not regCategories Is Nothing Then
					regStartMenu = regCategories.OpenSubKey("Start Menu", True)
					If regStartMenu Is Nothing Then
						regStartMenu = regCategories.CreateSubKey("Start Menu")
					End If
				End If

				If Not regApplications Is Nothing And Not regStartMenu Is Nothing Then
					
					Try
						regApplications.DeleteSubKey("{efaec6d1-c426-4be7-8882-c6d807304cdb}")
					Catch ex As Exception
					End Try

					Try
						regStartMenu.DeleteSubKey("{b0905d9b-6e1e-4052-b4c8-a37e6d04ba9d}")
					Catch ex As Exception
					End Try

				End If
	
			End If

		End If

	End Sub

	''' <summary>
	''' Returns True once the application GUID key exists under Applications; the Start Menu GUID
	''' entry itself is not checked, only its parent key. A missing Extensibility key is created, so
	''' even this check can write to the registry.
	''' </summary>
	Public Function CheckStartMenuLink() As Boolean

		WriteLog("CheckStartMenuLink")

		Dim regLocal As RegistryKey = Registry.LocalMachine
		Dim regMediaCenter As RegistryKey
		Dim regExtensibility As RegistryKey
		Dim regApplications As RegistryKey
		Dim regCategories As RegistryKey
		Dim regStartMenu As RegistryKey

		regMediaCenter = regLocal.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center")

		If Not regMediaCenter Is Nothing Then

			regExtensibility = regMediaCenter.OpenSubKey("Extensibility", True)
			If regExtensibility Is Nothing Then
				regExtensibility = regMediaCenter.CreateSubKey("Extensibility")
			End If

			If Not regExtensibility Is Nothing Then

				regApplications = regExtensibility.OpenSubKey("Applications", True)

				If Not regApplications Is Nothing Then
					regCategories = regExtensibility.OpenSubKey("Categories", True)
					If Not regCategories Is Nothing Then
						regStartMenu = regCategories.OpenSubKey("Start Menu", True)
						If Not regStartMenu Is Nothing Then

							Dim regApplication As RegistryKey = regApplications.OpenSubKey("{efaec6d1-c426-4be7-8882-c6d807304cdb}", True)

							If Not regApplication Is Nothing Then

								WriteLog("CheckStartMenuLink - Return True")

								Return True

							Else

								WriteLog("CheckStartMenuLink - MyMovies Guid Key Missing")

							End If

						Else

							WriteLog("CheckStartMenuLink - Start Menu Key Missing")

						End If

					Else

						WriteLog("CheckStartMenuLink - Categories Key Missing")

					End If

				Else

					WriteLog("CheckStartMenuLink - Applications Key Missing")

				End If

			Else

				WriteLog("CheckStartMenuLink - Extensibility Key Missing")

			End If

		Else

			WriteLog("CheckStartMenuLink - Media Center Key Missing")

		End If

		WriteLog("CheckStartMenuLink - Return False")

		Return False

	End Function

	''' <summary>
	''' Reads soundEffectsEnabled from the current user's Media Center settings. "1" yields True,
	''' and any other value or a missing value yields False. When the settings key is absent the
	''' default is True. The Boolean is returned through a String result, so callers receive "True"
	''' or "False".
	''' </summary>
	Public Function ButtonSoundsEnabled() As String

		Dim regCurrentUser As RegistryKey = Registry.CurrentUser
		Dim regSettings As RegistryKey

		regSettings = regCurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center\Settings\MCE.PerUserSettings")

		If Not regSettings Is Nothing Then

			' GetValue gives Nothing for a missing value, and Nothing compares equal to "" in
			' Visual Basic, so the test below fails and False is returned.
			Dim strValue As String = regSettings.GetValue("soundEffectsEnabled")

			If strValue = "1" Then
				Return True
			Else
				Return False
			End If

		Else
			Return True
		End If

	End Function

	''' <summary>
	''' Same lookup as ButtonSoundsEnabled but for enableAlwaysOnTop, and a missing settings key
	''' means False here.
	''' </summary>
	Public Function AlwaysOnTopEnabled() As String

		Dim regCurrentUser As RegistryKey = Registry.CurrentUser
		Dim regSettings As RegistryKey

		regSettings = regCurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Media Center\Settings\MCE.PerUserSettings")

		If Not regSettings Is Nothing Then

			Dim strValue As String = regSettings.GetValue("enableAlwaysOnTop")

			If strValue = "1" Then
				Return True
			Else
				Return False
			End If

		Else
			Return False
		End If

	End Function

	'Start the external player with specified file name
	Public Function StartExternalPlayer(ByVal strFilename As String) As String

		' Both settings are read again on every call, so configuration changes take effect on the
		' next play.
		strExternalPlayerPath = GetConfiguration("ExternalPlayerPath")
		' The file name fills placeholder {0}: parameters "/play {0}" with C:\m.avi become /play
		' "C:\m.avi".
		strExternalPlayerParms = GetConfiguration("ExternalPlayerParms")
		'Masklayout in configuration file is from MCE configuration, but parameter should be in quotes.
		strExternalPlayerParms = String.Format(strExternalPlayerParms, """" & strFilename & """") 

		' If the external player path exists bring it up, and start poll
		If File.Exists(strExternalPlayerPath) Then

			'Start new thread for the external player process
			Dim threadExternalPlayer As New Thread(AddressOf ExternalPlayerThread)
			threadExternalPlayer.Name = "ExecuteExternalPlayer " & strExternalPlayerParms
			' Reset before the thread starts; the thread's poll loop runs until the exit handler
			' or its Catch sets this back to True.
			bolExternalPlayerExited = False
			threadExternalPlayer.Start()

			'Start Thread Status
			Return ""

		Else

			WriteLog("External player path not configured.")

			' An empty string means success, so callers test for "" and show any other text as the
			' error.
			Return LocalizationString(10231)

		End If

	End Function

	'Minimize everything
	Private Sub Minimize()

		keybd_event(VK_LWIN, 0, 0, 0)
		keybd_event(&H4D, 0, 0, 0)
		keybd_event(VK_LWIN, 0, KEYEVENTF_KEYUP, 0)

	End Sub

	'Mount Daemon drive with specified file
	Public Function MountISOFile(ByVal strFilename As String) As String

		'Get daemon configuration path
		strDaemonPath = GetDaemonInstallPath()

		' If the DaemonTools is installed
		If File.Exists(strDaemonPath) Then
			' MountDaemon only starts a thread, so this Catch sees thread-start failures alone;
			' errors from the tool itself are logged on the worker thread and never reach this
			' return value.
			Try
				'Mount the Daemon Drive
				strDaemonMountFile = strFilename
				MountDaemon()
				Return ""
			Catch ex As Exception
				Return ex.Message
			End Try
		Else
			' Returned when no file exists at the configured tool path.
			Return LocalizationString(10129)
		End If

	End Function

    ''' <summary>
    ''' Sets bitWatched to intWatched on the row whose intId is intTitle; an unknown id updates no
    ''' rows. Both values are integers concatenated into the SQL text.
    ''' </summary>
    Public function SetTitleWatchedStatus (intTitle As Integer, intWatched As Integer)

		Dim dbConnection As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
		Dim dbCommand As OleDbCommand

		dbConnection.Open()
		dbCommand = dbConnection.CreateCommand
		dbCommand.CommandText = "UPDATE tblTitles SET bitWatched = " & intWatched & " WHERE intId = " & intTitle
		dbCommand.ExecuteNonQuery()
		dbConnection.Close()

	End Function

	''' <summary>
	''' Returns -1 when the database file is missing or any step throws, 0 when tblDatabase has no
	''' rows, and otherwise intVersion from the first row read.
	''' </summary>
	Public Function GetDatabaseVersion() As Integer

		If File.Exists(GetDatabasePath() & "mymovies.mdb") Then

			Try

				Dim intVersion As Integer
				Dim dbCommand As OleDbCommand
				Dim dbConnection As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")

				dbConnection.Open()
				intVersion = 0
				dbCommand = dbConnection.CreateCommand
				dbCommand.CommandText = "SELECT intVersion FROM tblDatabase"

				Dim dbReader As OleDbDataReader = dbCommand.ExecuteReader()

				If dbReader.Read() Then
					intVersion = CInt(dbReader.GetValue(0))
				End If

				dbReader.Close()
				dbConnection.Close()

				Return intVersion

			Catch ex As Exception

				Return -1

			End Try

		Else

			Return -1

		End If

	End Function

	''' <summary>
	''' Uses the current thread culture, for example "M/d/yyyy" under en-US.
	''' </summary>
	Public Function GetLocaleDateFormat() As Object

		Return DateTimeFormatInfo.CurrentInfo.ShortDatePattern

	End Function

	''' <summary>
	''' Counts matches for the modes Titles, Actors or Directors, capped at 50; any other mode
	''' returns 0. The search text is wrapped in % for a substring match. Only Titles applies
	''' intMaxRestriction, as a ceiling on the certification sort order; with bolRestricted False
	''' that ceiling is 10. For example, 73 matching actors return 50.
	''' </summary>
	Public Function GetSearchCollectionItems(ByVal strSearchMode As String, ByVal strSearchString As String, Optional ByVal bolRestricted As Boolean = True) As Integer

		Dim intMaxRestriction As Integer

		If bolRestricted Then
			intMaxRestriction = CInt(GetMaxRestriction())
		Else
			intMaxRestriction = 10
		End If

		Select Case strSearchMode

			Case "Titles"

				Dim intCount As Integer
				Dim dbCommand As OleDbCommand
				Dim dbConnection As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")

				dbConnection.Open()
				dbCommand = dbConnection.CreateCommand
				' The join drops titles whose intCertification has no row in tblCertifications, so
				' such titles are never counted.
				dbCommand.CommandText = "SELECT Count(tblTitles.intId) FROM tblTitles, tblCertifications WHERE tblTitles.intCertification = tblCertifications.intId AND tblCertifications.intSort <= " & intMaxRestriction & " AND (tblTitles.nvcLocalTitle LIKE ? OR tblTitles.nvcOriginalTitle LIKE ?)"
				' OleDb binds ? markers by position and ignores the names, so these two parameters
				' must stay in the order of the LIKE clauses.
				dbCommand.Parameters.Add(New OleDbParameter("@strLocalTitle", "%" & strSearchString & "%"))
				dbCommand.Parameters.Add(New OleDbParameter("@strOriginalTitle", "%" & strSearchString & "%"))
				intCount = CInt(dbCommand.ExecuteScalar())

				If intCount > 50 Then
					intCount = 50
				End If

				dbConnection.Close()

				Return intCount

			Case "Actors"

				Dim intCount As Integer
				Dim dbCommand As OleDbCommand
				Dim dbConnection As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")

				dbConnection.Open()
				dbCommand = dbConnection.CreateCommand
				dbCommand.CommandText = "SELECT Count(intId) FROM tblActors WHERE nvcName LIKE ?"
				dbCommand.Parameters.Add(New OleDbParameter("@strName", "%" & strSearchString & "%"))
				intCount = CInt(dbCommand.ExecuteScalar())

				If intCount > 50 Then
					intCount = 50
				End If

				dbConnection.Close()

				Return intCount

			Case "Directors"

				Dim intCount As Integer
				Dim dbCommand As OleDbCommand
				Dim dbConnection As OleDbConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")

				dbConnection.Open()
				dbCommand = dbConnection.CreateCommand
				dbCommand.CommandText = "SELECT Count(intId) FROM tblDirectors WHERE nvcName LIKE ?"
				dbCommand.Parameters.Add(New OleDbParameter("@strName", "%" & strSearchString & "%"))
				intCount = CInt(dbCommand.ExecuteScalar())

				If intCount > 50 Then
					intCount = 50
				End If

				dbConnection.Close()

				Return intCount

		End Select

		Return 0

	End Function

	#End Region

	#Region "Shared Functions"

	''' <summary>
	''' Reads InstallPath from the program's key under HKLM\Software; a missing value gives "".
	''' </summary>
	Public Shared Function GetInstallPath() As Object

		Dim regLocal As RegistryKey = Registry.LocalMachine
		Dim regData As RegistryKey
		Dim regSoftware As RegistryKey = regLocal.OpenSubKey("Software")

		regData = regSoftware.OpenSubKey("My Movies")

		Return regData.GetValue("InstallPath", "")

	End Function

	''' <summary>
	''' Returns Nothing when the key is missing and "" when the value is missing. Callers append
	''' "mymovies.mdb" directly, so the stored path needs a trailing separator.
	''' </summary>
	Public Shared Function GetDatabasePath() As Object

		Dim regLocal As RegistryKey = Registry.LocalMachine
		Dim regData As RegistryKey
		Dim regSoftware As RegistryKey = regLocal.OpenSubKey("Software")

		regData = regSoftware.OpenSubKey("My Movies")

		If Not regData Is Nothing Then
			Return regData.GetValue("DatabasePath", "")
		End If

		Return Nothing

	End Function

	''' <summary>
	''' Reads the same InstallPath value in the same way as GetInstallPath.
	''' </summary>
	Public Shared Function GetInstallPathShared() As Object

		Dim regLocal As RegistryKey = Registry.LocalMachine
		Dim regData As RegistryKey
		Dim regSoftware As RegistryKey = regLocal.OpenSubKey("Software")

		regData = regSoftware.OpenSubKey("My Movies")

		Return regData.GetValue("InstallPath", "")

	End Function

	#End Region

	#Region "Private Functions"

	'Start the Daemon thread which handle mounting
	Private Sub MountDaemon()

		'Start new thread for the process
		Dim threadDaemon As New Thread(AddressOf MountDaemonThread)
		' The thread reads strDaemonMountFile when it runs, so the name records the file requested
		' at launch time.
		threadDaemon.Name = "LaunchDaemon " & strDaemonMountFile
		threadDaemon.Start()

	End Sub

	''' <summary>
	''' First unmounts device 0 and waits for that process to exit, so the mount that follows does
	''' not overlap it. If the unmount cannot start, the mount is skipped. The mount process is
	''' started without waiting, and all failures go only to the log.
	''' </summary>
	Private Shared Sub MountDaemonThread()

		'Create the process start info.
		Dim psiDaemon As New ProcessStartInfo

		'Unmount the daemon drive
		psiDaemon.FileName = strDaemonPath
		psiDaemon.Arguments = "-unmount 0"
		psiDaemon.UseShellExecute = False
		psiDaemon.CreateNoWindow = True
		Try
			Dim DaemonProcess As System.Diagnostics.Process = System.Diagnostics.Process.Start(psiDaemon)
			DaemonProcess.WaitForExit()
		Catch ex As Exception
			' This runs on the worker thread, where a throw would end the program; the failure
			' goes to the log.
			WriteLog("Could not start Daemon Tools - exception: " & ex.Message)
			Exit Sub
		End Try

		'Mount the daemon drive with file
		psiDaemon = New ProcessStartInfo
		psiDaemon.FileName = strDaemonPath
		' For D:\x.iso the arguments become -mount 0,"D:\x.iso"; the quotes keep paths with spaces
		' intact.
		psiDaemon.Arguments = "-mount 0,""" & strDaemonMountFile & """"
		psiDaemon.UseShellExecute = False
		psiDaemon.CreateNoWindow = True
		Try
			System.Diagnostics.Process.Start(psiDaemon)
		Catch ex As Exception
			WriteLog("Could not start Daemon Tools - exception: " & ex.Message)
		End Try

	End Sub

	''' <summary>
	''' Raised when the player process ends. It starts ehshell.exe again and waits for input idle
	''' before setting the flag, so the poll loop ends only once the shell is ready.
	''' </summary>
	Private Shared Sub ExternalPlayer_Exited(ByVal sender As Object, ByVal e As System.EventArgs)
		
		WriteLog("Player Exited, Starting ehshell.exe.")

		' Bring MCE back on stage
		dim EhshellProcess As System.Diagnostics.Process = System.Diagnostics.Process.Start("C:\WINDOWS\eHome\ehshell.exe")

		EhshellProcess.WaitForInputIdle()

		bolExternalPlayerExited = True

	End Sub

	''' <summary>
	''' Starts the player through the shell with the Shared path and arguments. It attaches the
	''' Exited handler, then enables events so the handler can fire. It then polls the flag until
	''' the handler sets it. The handler is removed afterwards, so a later play does not stack
	''' handlers on this process object.
	''' </summary>
	Private Shared Sub ExternalPlayerThread()
		
		Dim psiExternalPlayer As New ProcessStartInfo

		psiExternalPlayer.FileName = strExternalPlayerPath
		psiExternalPlayer.Arguments = strExternalPlayerParms
		psiExternalPlayer.UseShellExecute = True 
		psiExternalPlayer.CreateNoWindow = False

		WriteLog("Starting external player - filename: '" & strExternalPlayerPath & "', arguments '" & strExternalPlayerParms & "'")

		Try

			Dim processExternalPlayer As Process = Process.Start(psiExternalPlayer)

			AddHandler processExternalPlayer.Exited, AddressOf ExternalPlayer_Exited

			processExternalPlayer.EnableRaisingEvents = True

			' Waiting for Player to exit
			Do

				' Polls every 100 ms; only the Exited handler or the Catch below sets the flag, so
				' the loop waits as long as the player runs.
				Thread.Sleep(100)

			Loop While bolExternalPlayerExited = False

			RemoveHandler processExternalPlayer.Exited, AddressOf ExternalPlayer_Exited

		Catch ex As Exception

			WriteLog("Could not start external player - exception: " & ex.Message)

			' This runs on the worker thread, where a throw would end the program. The play is
			' over, so a caller polling IsExternalPlayerExited goes on.
			bolExternalPlayerExited = True

		End Try

	End Sub


	#End Region

End Class
