' A URL is downloaded through WinInet. SetProxy chooses direct or proxy access from
' TrayApplication.Config and builds a Base64 credential header. TryDownload opens a session and
' the URL with a forced reload, and reads 256 KiB chunks into memory until a read fails or returns
' no bytes. It then decodes the bytes as UTF-8 and closes both handles. The result is True only
' when the final read call succeeded, and False with an empty string when the session or URL
' cannot be opened.
Option Compare Text

Imports System.Text
Imports System.Runtime.InteropServices

Friend Class WebFetcher
    Public Declare Function InternetOpen Lib "WinInet.dll" Alias "InternetOpenA" (ByVal agent As String, ByVal accessType As Integer, ByVal proxyName As String, ByVal proxyBypass As String, ByVal flags As Integer) As IntPtr
    Public Declare Function InternetOpenUrl Lib "WinInet.dll" Alias "InternetOpenUrlA" (ByVal session As IntPtr, ByVal url As String, ByVal header As String, ByVal headerLength As Integer, ByVal flags As Integer, ByVal context As Integer) As Integer
    Public Declare Auto Function InternetReadFile Lib "WinInet.dll" (ByVal handle As Integer, <MarshalAs(UnmanagedType.LPArray)> ByVal newBuffer() As Byte, ByVal bufferLength As Integer, ByRef bytesRead As Integer) As Integer
    Public Declare Function InternetCloseHandle Lib "WinInet.dll" (ByVal hInternet As Integer) As Integer

    Private Const INTERNET_OPEN_TYPE_DIRECT As Integer = 1
    Private Const INTERNET_OPEN_TYPE_PROXY As Integer = 3
    ''' <summary>
    ''' This flag makes WinInet fetch from the server instead of its cache.
    ''' </summary>
    Private Const INTERNET_FLAG_RELOAD As Integer = &H80000000
    Private Const USER_AGENT As String = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.0)"

    Friend Function TryDownload(ByVal strURL As String, ByRef strResult As String) As Boolean
        ' The array holds 262147 bytes, and each read asks for at most 262144 of them.
        Dim bufRead(262146) As Byte
        Dim lngBytesRead As Integer
        Dim lngUrlHandle As Integer = 0
        Dim lngFlags As Integer = 0

        TryDownload = False
        strResult = ""

        Dim lngAccessType As Integer
        Dim strProxyName As String
        Dim strHeader As String
        Call SetProxy(lngAccessType, strProxyName, strHeader)
        strHeader &= ""
        Dim hInternet As IntPtr
        hInternet = InternetOpen(USER_AGENT, lngAccessType, strProxyName, Nothing, lngFlags)

        If Not hInternet.Equals(IntPtr.Zero) Then
            ' The bytes are gathered and decoded once, so a character of several bytes stays whole.
            Dim stmData As New IO.MemoryStream
            Dim hURL As Integer
            ' The header text goes with its length, and lngUrlHandle (0) is passed as the context
            ' value.
            hURL = InternetOpenUrl(hInternet, strURL, strHeader, strHeader.Length, INTERNET_FLAG_RELOAD, lngUrlHandle)
            If hURL <> 0 Then
                Do
                    ' A nonzero return means the read succeeded. A successful read of zero bytes
                    ' marks the end of data, which ends the loop with True.
                    TryDownload = InternetReadFile(hURL, bufRead, 262144, lngBytesRead) <> 0
                    If TryDownload And lngBytesRead > 0 Then
                        stmData.Write(bufRead, 0, lngBytesRead)
                        ' The message loop keeps running between chunks.
                        System.Windows.Forms.Application.DoEvents()
                    End If
                Loop While TryDownload And lngBytesRead > 0
                ' Bytes are always decoded as UTF-8, whatever encoding the feed declares. After a
                ' failed read, the bytes gathered so far are still decoded.
                strResult = Encoding.UTF8.GetString(stmData.ToArray())
                InternetCloseHandle(hURL)
            End If
            ' The session handle is closed whether or not the URL opened.
            InternetCloseHandle(hInternet.ToInt32)
        End If
    End Function
    ''' <summary>
    ''' The defaults are direct access, no proxy name and an empty header. The proxy port is
    ''' appended only when above 0. Credentials are encoded only when the user or password is set,
    ''' with the domain in front when one is given.
    ''' </summary>
    Private Sub SetProxy(ByRef lngAccessType As Integer, ByRef strProxyName As String, ByRef strHeader As String)
        lngAccessType = INTERNET_OPEN_TYPE_DIRECT
        strProxyName = Nothing
        strHeader = ""
        If TrayApplication.Config.UseProxy Then
            lngAccessType = INTERNET_OPEN_TYPE_PROXY
            strProxyName = TrayApplication.Config.ProxyServer
            If TrayApplication.Config.ProxyPort > 0 Then
                strProxyName = strProxyName & "" & CStr(TrayApplication.Config.ProxyPort)
            End If
            If TrayApplication.Config.ProxyUser <> "" Or TrayApplication.Config.ProxyPassword <> "" Then
                If TrayApplication.Config.ProxyDomain = "" Then
                    strHeader = TrayApplication.Config.ProxyUser & "" & TrayApplication.Config.ProxyPassword
                Else
                    strHeader = TrayApplication.Config.ProxyDomain & "" & TrayApplication.Config.ProxyUser & "" & TrayApplication.Config.ProxyPassword
                End If
                ' Encoding.ASCII turns any character outside ASCII into "?" before the Base64
                ' step.
                Dim bytHeader() As Byte = Encoding.ASCII.GetBytes(strHeader)
                strHeader = Convert.ToBase64String(bytHeader)
                strHeader = "" & strHeader & ""
            End If
        End If
    End Sub
End Class
