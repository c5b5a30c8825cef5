Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Lays out the install and database folders with the start command (004_mymovies/start.sh
''' --install-only), in a temporary folder and a registry of the tests' own.
''' </summary>
Public Module Install

    Public ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "mymovies-tests") & "/"
    Public ReadOnly InstallPath As String = Root & "install/"
    Public ReadOnly DatabasePath As String = Root & "database/"
    Public ReadOnly Repository As String = FindRepository()
    Private bolDone As Boolean = False
    ''' <summary>
    ''' The stand-in sites started, held so that their standard input stays open while the tests run.
    ''' </summary>
    Private lstServers As New List(Of Process)

    Private Function FindRepository() As String
        Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(strFolder, "MyMovies.slnx"))
            strFolder = IO.Path.GetDirectoryName(strFolder.TrimEnd("/"c))
        Loop
        Return strFolder & "/"
    End Function

    Public Sub Setup()
        If bolDone Then Return
        ' MONO_IOMAP finds MyMovies.dll for a reference to mymovies, so the program is loaded by
        ' its path before a test names one of its types.
        Reflection.Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mymovies.exe"))
        ' Read by Mono at the first registry call, which has not happened yet.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Root & "registry")
        Environment.SetEnvironmentVariable("MYMOVIES_HOME", Root)
        If IO.Directory.Exists(Root) Then IO.Directory.Delete(Root, True)
        ' Mono's file dialog starts on the desktop folder, which a new machine may lack.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        RunStart()
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & StartWebSite(Repository & "stubs/WebSite/bin/Debug/net48/WebSite.exe"))
        bolDone = True
    End Sub

    ''' <summary>
    ''' A stand-in web site on a free port; it stops when this process ends and its standard
    ''' input closes.
    ''' </summary>
    Public Function StartWebSite(ByVal strProgram As String) As Integer
        Dim intPort As Integer = FreePort()
        Dim objStart As New ProcessStartInfo("mono", """" & strProgram & """ " & intPort & " stdin")
        objStart.UseShellExecute = False
        objStart.RedirectStandardOutput = True
        objStart.RedirectStandardInput = True
        Dim objServer As Process = Process.Start(objStart)
        objServer.StandardOutput.ReadLine()
        lstServers.Add(objServer)
        Return intPort
    End Function

    ''' <summary>
    ''' A port of the loopback address that nothing listens on.
    ''' </summary>
    Public Function FreePort() As Integer
        Dim objPort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objPort.Start()
        Dim intPort As Integer = CType(objPort.LocalEndpoint, Net.IPEndPoint).Port
        objPort.Stop()
        Return intPort
    End Function

    ''' <summary>
    ''' An empty file, and its folders.
    ''' </summary>
    Public Sub Touch(ByVal strFile As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strFile))
        IO.File.WriteAllText(strFile, "")
    End Sub

    Public Sub RunStart()
        Dim objStart As New ProcessStartInfo("bash", """" & Repository & "004_mymovies/start.sh"" --install-only")
        objStart.UseShellExecute = False
        Using objProcess As Process = Process.Start(objStart)
            objProcess.WaitForExit()
            If objProcess.ExitCode <> 0 Then Throw New Exception("start.sh failed")
        End Using
    End Sub

    ''' <summary>
    ''' An empty database as the installer ships it, with the given rows.
    ''' </summary>
    Public Sub FreshDatabase(ByVal ParamArray astrRows() As String)
        For Each strFile As String In IO.Directory.GetFiles(DatabasePath, "mymovies.mdb*")
            IO.File.Delete(strFile)
        Next
        RunStart()
        For Each strRow As String In astrRows
            Sql(strRow)
        Next
    End Sub

    ''' <summary>
    ''' Runs SQLite's own SQL on the database, past the program's code.
    ''' </summary>
    Public Function Sql(ByVal strSql As String) As Object
        Using cnn As New SqliteConnection("Data Source=" & DatabasePath & "mymovies.mdb;Journal Mode=WAL")
            cnn.Open()
            Using cmd As SqliteCommand = cnn.CreateCommand()
                cmd.CommandText = strSql
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Polls until Finished is True or intSeconds have passed (a worker of the collection, as
    ''' the pages poll it, or a program started), and returns Finished.
    ''' </summary>
    Public Function Poll(ByVal Finished As Func(Of Boolean), Optional ByVal intSeconds As Integer = 60) As Boolean
        Dim datTimeout As Date = Now.AddSeconds(intSeconds)
        Do Until Finished() OrElse Now > datTimeout
            Threading.Thread.Sleep(100)
        Loop
        Return Finished()
    End Function

    ''' <summary>
    ''' Lets the windows handle what is waiting for them.
    ''' </summary>
    Public Sub Pump()
        For intCount As Integer = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    ''' <summary>
    ''' The main window of mymovies.exe, open on the database.
    ''' </summary>
    Public Function MainWindow() As Form
        Dim frm As New mymovies.AddMovie
        frm.Show()
        Pump()
        Return frm
    End Function

    ''' <summary>
    ''' A control of a window by its field name.
    ''' </summary>
    Public Function Field(ByVal frm As Form, ByVal strName As String) As Object
        Return GetPrivate(frm, strName)
    End Function

    ''' <summary>
    ''' Runs a job of a window as the user answers its dialogs: a message box gets objAnswer, an
    ''' input box, or the file dialog dlgFile, gets strInput and OK, another dialog is answered by
    ''' answer or else closed. Returns the texts of the message boxes, one a line.
    ''' </summary>
    Public Function Answering(ByVal action As Action, Optional ByVal objAnswer As DialogResult = DialogResult.OK, Optional ByVal strInput As String = "", Optional ByVal dlgFile As FileDialog = Nothing, Optional ByVal answer As Action(Of Form) = Nothing) As String
        Dim strShown As String = ""
        Dim intFileAnswers As Integer = 0
        Dim tmrAnswer As New Timer With {.Interval = 50}
        AddHandler tmrAnswer.Tick, _
            Sub()
                For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If frm.GetType().Name = "MessageBoxForm" AndAlso frm.Visible Then
                        strShown &= CStr(frm.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(frm)) & vbLf
                        frm.DialogResult = objAnswer
                    ElseIf dlgFile IsNot Nothing AndAlso frm.Modal AndAlso frm.Visible AndAlso DialogField(dlgFile, "fileNameComboBox").FindForm() Is frm Then
                        ' Mono's file dialog: the file name and Open the first time, then Cancel.
                        If intFileAnswers = 0 Then
                            DialogField(dlgFile, "fileNameComboBox").Text = strInput
                            Click(CType(DialogField(dlgFile, "openSaveButton"), Button))
                        Else
                            Click(CType(DialogField(dlgFile, "cancelButton"), Button))
                        End If
                        intFileAnswers += 1
                    ElseIf answer IsNot Nothing AndAlso frm.Modal AndAlso frm.Visible Then
                        answer(frm)
                    ElseIf frm.Modal AndAlso frm.Visible AndAlso frm.AcceptButton IsNot Nothing Then
                        For Each txtInput As TextBox In frm.Controls.OfType(Of TextBox).Take(1)
                            txtInput.Text = strInput
                        Next
                        Click(frm.AcceptButton)
                    ElseIf frm.Modal AndAlso frm.Visible Then
                        ' A dialog without an accept button, such as the folder browser: its OK.
                        Dim btnOk As Button = Descendants(frm).OfType(Of Button).FirstOrDefault(Function(b) b.Text = "OK")
                        If btnOk IsNot Nothing Then Click(btnOk) Else frm.Close()
                    End If
                Next
            End Sub
        tmrAnswer.Start()
        Try
            action()
        Finally
            tmrAnswer.Stop()
        End Try
        Return strShown
    End Function

    ''' <summary>
    ''' Clicks after the timer's tick, so that a dialog the click opens is answered too.
    ''' </summary>
    Private Sub Click(ByVal btnClick As IButtonControl)
        Dim ctlButton As Control = btnClick
        ctlButton.BeginInvoke(New Action(AddressOf btnClick.PerformClick))
    End Sub

    Private Function DialogField(ByVal dlgFile As FileDialog, ByVal strName As String) As Control
        Return GetType(FileDialog).GetField(strName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(dlgFile)
    End Function

    Private Function Descendants(ByVal ctlParent As Control) As IEnumerable(Of Control)
        Return ctlParent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    ''' <summary>
    ''' Calls a member of the form that its own handlers call, whatever its access.
    ''' </summary>
    Public Function CallPrivate(ByVal obj As Object, ByVal strName As String, ByVal ParamArray args() As Object) As Object
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        Return obj.GetType().GetMethod(strName, flags).Invoke(obj, args)
    End Function

    Public Function GetPrivate(ByVal obj As Object, ByVal strName As String) As Object
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        Dim objField As Reflection.FieldInfo = obj.GetType().GetField(strName, flags)
        If objField IsNot Nothing Then Return objField.GetValue(obj)
        Return obj.GetType().GetProperty(strName, flags).GetValue(obj, Nothing)
    End Function

End Module

''' <summary>
''' The base of every test class: the install layout is in place before a test runs.
''' </summary>
Public MustInherit Class InstalledTest
    Public Sub New()
        Install.Setup()
    End Sub
End Class
