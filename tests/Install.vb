Imports Microsoft.Win32

''' <summary>
''' Lays out the install folder as the installer leaves it, in a temporary folder, and names it in
''' the registry key that GetInstallPath and GetDatabasePath read.
''' </summary>
Public Module Install

    Public ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "mymovies-tests") & "/"
    Public ReadOnly InstallPath As String = Root & "install/"
    Public ReadOnly DatabasePath As String = Root & "database/"
    Private bolDone As Boolean = False

    Public Sub Setup()
        If bolDone Then Return
        Dim strOutput As String = AppDomain.CurrentDomain.BaseDirectory
        ' MONO_IOMAP finds MyMovies.dll for a reference to mymovies, so the program is loaded by
        ' its path before a test names one of its types.
        Reflection.Assembly.LoadFrom(IO.Path.Combine(strOutput, "mymovies.exe"))
        IO.Directory.CreateDirectory(InstallPath & "Modules")
        IO.Directory.CreateDirectory(InstallPath & "Temp")
        IO.File.Copy(IO.Path.Combine(strOutput, "renvivan.dll"), InstallPath & "Modules/renvivan.dll", True)
        Using regKey As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\My Movies")
            regKey.SetValue("InstallPath", InstallPath)
            regKey.SetValue("DatabasePath", DatabasePath)
        End Using
        bolDone = True
    End Sub

    ''' <summary>
    ''' Calls a member of the form that its own handlers call, whatever its access.
    ''' </summary>
    Public Function CallPrivate(ByVal obj As Object, ByVal strName As String, ByVal ParamArray args() As Object) As Object
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        Return obj.GetType().GetMethod(strName, flags).Invoke(obj, args)
    End Function

    Public Function GetPrivate(ByVal obj As Object, ByVal strName As String) As Object
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        Return obj.GetType().GetField(strName, flags).GetValue(obj)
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
