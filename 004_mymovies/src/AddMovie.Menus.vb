' Holds the main form's status bar and several menu handlers: the help links, the update check,
' importing titles from a folder tree or a tab-separated text file, and opening another database.
' Both importers work the same way. They reset strImportStatus, put a search term in txtSearch,
' call PerformSearch, select the first hit in lstResults and call AddTitle. Each step is logged
' through WriteImportStatusLog, and the ImportStatus dialog is shown at the end. Network reads go
' through the DownloadWeb and UploadWeb helpers, which retry by calling themselves with a higher
' retry number.
Imports System.Data.OleDb
Imports System.Threading
Imports System.Text
Imports System.IO
Imports System.Net
Imports win = System.Windows.Forms
Imports System.ComponentModel
Imports System.Reflection
Imports System.Xml

Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    '#############################################################
    '   INITIALIZE STATUS BAR
    '#############################################################

    'Progress status bar subclass
    Public Class ProgressStatus : Inherits System.Windows.Forms.StatusBar
        ''' <summary>
        ''' The bar stays hidden until the owner-drawn panel is first painted, because only then are
        ''' its bounds known.
        ''' </summary>
        Public progressBar As New System.Windows.Forms.ProgressBar
        ''' <summary>
        ''' This is the index into Panels of the panel that hosts the bar. The value -1 means no
        ''' panel has been chosen yet.
        ''' </summary>
        Private _progressBar As Integer = -1
        Public Sub New()
            progressBar.Hide()
            Controls.Add(progressBar)
        End Sub
        Public Property setProgressBar() As Integer
            Get
                Return _progressBar
            End Get
            Set(ByVal Value As Integer)
                _progressBar = Value
                ' The index must already exist in Panels, so panels have to be added before this
                ' is set. Owner-draw is what makes DrawItem fire for that panel, which is what
                ' places the bar.
                Panels(_progressBar).Style = StatusBarPanelStyle.OwnerDraw
            End Set
        End Property
        ''' <summary>
        ''' This runs on every repaint of the owner-drawn panel. The bar is kept inside the panel's
        ''' bounds, 5 pixels short of its width, and shown.
        ''' </summary>
        Private Sub Reposition(ByVal sender As Object, ByVal sbdevent As StatusBarDrawItemEventArgs) Handles MyBase.DrawItem
            progressBar.Location = New Point(sbdevent.Bounds.X, sbdevent.Bounds.Y)
            progressBar.Size = New Size(sbdevent.Bounds.Width - 5, sbdevent.Bounds.Height)
            progressBar.Show()
        End Sub

    End Class

    'Initialise the status bar
    Private Sub InitializeStatusBar()
        ' The panels get fixed widths and are added left to right, for a total width of 280 + 150
        ' + 3 × 110 = 760 pixels.
        sbpStatus = New StatusBarPanel
        Dim sbpOverview As New StatusBarPanel
        sbpTotalMovies = New StatusBarPanel
        sbpTotalActors = New StatusBarPanel
        sbpTotalDirectors = New StatusBarPanel
        sbpStatus.Width = 280
        sbpOverview.Width = 150
        sbpTotalMovies.Width = 110
        sbpTotalActors.Width = 110
        sbpTotalDirectors.Width = 110
        sbpStatus.BorderStyle = StatusBarPanelBorderStyle.Sunken
        sbpOverview.BorderStyle = StatusBarPanelBorderStyle.Sunken
        sbpTotalMovies.BorderStyle = StatusBarPanelBorderStyle.Sunken
        sbpTotalActors.BorderStyle = StatusBarPanelBorderStyle.Sunken
        sbpTotalDirectors.BorderStyle = StatusBarPanelBorderStyle.Sunken
        ' StatusBar must be a ProgressStatus, since setProgressBar and progressBar are used on it.
        With StatusBar
            .SizingGrip = False
            .Panels.Add(sbpStatus)
            .Panels.Add(sbpOverview)
            .Panels.Add(sbpTotalMovies)
            .Panels.Add(sbpTotalActors)
            .Panels.Add(sbpTotalDirectors)
            .ShowPanels = True
            ' Index 1 is sbpOverview, the second panel added above, so the progress bar is drawn
            ' over it. This line has to come after the Add calls.
            .setProgressBar = 1
            .progressBar.Minimum = 0
            .progressBar.Maximum = 100
        End With
        Me.Controls.Add(StatusBar)
    End Sub

    '#############################################################
    '   MITS AND MENUS
    '#############################################################

    Private Sub mitForum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitForum.Click
        OpenWebPage("http://www.filmshelf.example/forum.aspx")
    End Sub

    ' Mono's shell execute opens no URL, so on Unix the desktop's opener (xdg-open) gets it.
    Friend Shared Sub OpenWebPage(ByVal strUrl As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", strUrl)
        Else
            Process.Start(strUrl)
        End If
    End Sub

    Private Sub mitAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitAbout.Click
        Dim frmAbout As New About
        frmAbout.ShowDialog()
    End Sub

    Private Sub mitUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitUpdates.Click

        ' A Double, so that a version differing only in its last digit (a tenth here) compares
        ' as newer.
        Dim dblSiteVersion As Double
        Dim strInstalledVersion As String
        Dim strSiteVersion As String = ""

        dblSiteVersion = 0

        'Parse current version number, which is in x.x.x.x format eg 1.4.2.0
        Dim strAssemblyVersion As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        strInstalledVersion = CStr((Integer.Parse(strAssemblyVersion.Replace(".", "")) / 10) - 100)

        Try
            ' On failure this call has already retried several times before it throws. Only the
            ' final failure reaches this handler, and strSiteVersion then stays empty.
            strSiteVersion = DownloadWebDataString("http://www.filmshelf.example/version")
        Catch ex As Exception
            MsgBox(LocalizationString(10490), MsgBoxStyle.OkOnly)
        End Try

        ' An empty string means the download failed, so no comparison is made and the user has
        ' already been told.
        If Not strSiteVersion = "" Then

            ' The site's version goes through the same transformation as the installed one, so the
            ' two numbers are on the same scale.
            dblSiteVersion = CDbl(Integer.Parse(strSiteVersion.Replace(".", "")) / 10) - 100
            ' Only a strictly higher site number offers the download page. Equal versions fall
            ' through to the message for the up-to-date case.
            If dblSiteVersion > CDbl(strInstalledVersion) Then
                If MsgBox(LocalizationString(10491), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    'Launch website
                    OpenWebPage("http://www.filmshelf.example/")
                End If
            Else
                MsgBox(LocalizationString(10492), MsgBoxStyle.OkOnly)
            End If
        End If

    End Sub

#Region " Import Folders "
    Private Sub mitAllFolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitAllFolders.Click
        ImportFolders(True)
    End Sub
    '#############################################################
    '   IMPORT NEW FOLDER
    '#############################################################
    Private Sub mitNewFolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitNewFolders.Click
        ImportFolders(False)
    End Sub

    Private Sub ImportFolders(ByVal bolAll As Boolean)

        ' Nothing is logged or imported if the folder dialog is cancelled.
        If SelectVideoFolder.ShowDialog = win.DialogResult.OK Then
            ' The log is cleared here, so the status dialog at the end shows only this run.
            strImportStatus = ""
            Me.WriteImportStatusLog(LocalizationString(10260) & """" & SelectVideoFolder.SelectedPath & """")
            ' Folder imports select the online option before searching, while the text-file import
            ' selects the offline one.
            rbtOnline.Checked = True
            rbtOffline.Checked = False
            Me.IndexDirectory(SelectVideoFolder.SelectedPath, bolAll)
            Me.WriteImportStatusLog(LocalizationString(10261))
            Dim frmImportStatus As New ImportStatus
            frmImportStatus.ShowDialog(Me)
        End If
    End Sub

    ''' <summary>
    ''' This walks the folder tree depth-first. It tries to match and add a title for each subfolder
    ''' that holds video, then recurses into that subfolder, whatever the outcome. The source folder
    ''' itself is never tested, only its subfolders.
    ''' </summary>
    Private Sub IndexDirectory(ByVal strSourceDirectory As String, ByVal bolAll As Boolean)

        Dim strDirectories() As String
        Dim strDirectoryName As String
        Dim bolProceed As Boolean

        'load data reader to check for folder already in databse
        Dim oleCmdSelect As OleDbCommand
        ' Each recursion level opens its own connection and keeps it open while its children are
        ' processed. The connection is closed only after the loop. GetDatabasePath must end with a
        ' separator, because the file name is appended directly.
        Dim oleConnection As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        oleConnection.Open()

        strDirectories = Nothing

        Try
            ' An unreadable folder is logged and skipped, and its subtree is not visited.
            strDirectories = Directory.GetDirectories(strSourceDirectory)
        Catch ex As Exception
            WriteImportStatusLog(LocalizationString(10262) & """" & strSourceDirectory & """: " & ex.Message)
        End Try

        If Not strDirectories Is Nothing Then

            'for each folder in the array
            For Each strDirectory As String In strDirectories
                ' This is the text after the last separator. A path with no separator is returned
                ' whole.
                strDirectoryName = Strings.Right(strDirectory, Len(strDirectory) - InStrRev(strDirectory, IO.Path.DirectorySeparatorChar))

                'if directory found with files that can be imported
                If Me.VideosFound(strDirectory) Then

                    bolProceed = True

                    ' When bolAll is False, a folder whose exact path is already stored in
                    ' tblTitles.nvcFolder is skipped. When bolAll is True, such folders are
                    ' imported again.
                    If bolAll = False Then
                        'query database to check that the directory is not already in the database
                        oleCmdSelect = oleConnection.CreateCommand
                        oleCmdSelect.CommandText = "SELECT intId FROM tblTitles WHERE nvcFolder = ?"
                        oleCmdSelect.Parameters.AddWithValue("@nvcFolder", strDirectory)
                        Dim oleDataReader As OleDbDataReader = oleCmdSelect.ExecuteReader
                        If oleDataReader.Read Then
                            bolProceed = False
                        End If
                        oleDataReader.Close()
                    End If

                    If bolProceed = True Then
                        Dim strMCName As String
                        CancelEdit(False)
                        strMCName = strDirectoryName

                        'remove the, at the end and put at front (if it exists)
                        If Strings.Right(LCase(strMCName), 5) = ", the" Then strMCName = "The " & Strings.Left(strMCName, Len(strMCName) - 5)

                        'set search text
                        txtSearch.Text = strMCName
                        Me.PerformSearch(False)

                        ' Only the first search result is ever used. The title is added only if
                        ' txtLocalTitle is non-empty once that result is selected.
                        If lstResults.Items.Count > 0 Then
                            lstResults.SelectedIndex = 0
                            If txtLocalTitle.Text <> "" Then
                                Me.WriteImportStatusLog(LocalizationString(10265) & """" & txtLocalTitle.Text & """ " & LocalizationString(10266) & " """ & strDirectoryName & """ " & LocalizationString(10267) & " """ & strDirectory & """")

                                'Add Title
                                Me.AddTitle(strDirectory, 0)
                            Else
                                Me.WriteImportStatusLog(LocalizationString(10263) & """" & strDirectoryName & """ in folder """ & strDirectory & """")
                            End If
                        Else
                            Me.WriteImportStatusLog(LocalizationString(10263) & """" & strDirectoryName & """ in folder """ & strDirectory & """")
                        End If
                    Else
                        Me.WriteImportStatusLog(LocalizationString(10292) & """" & strDirectory & """")
                    End If
                Else
                    Me.WriteImportStatusLog(LocalizationString(10264) & """" & strDirectory & """")
                End If
                ' The recursion is outside every branch, so subfolders are scanned even when the
                ' parent was imported, skipped or had no video.
                Me.IndexDirectory(strDirectory, bolAll)
            Next strDirectory
        End If

        oleConnection.Close()

    End Sub
    '#############################################################
    '   CHECK IF VIDEOS FOUND
    '#############################################################
    Function VideosFound(ByVal strDirectory As String) As Boolean

        'if there is an image folder found, we will use that instead of searching for
        'individual files
        If Directory.Exists(strDirectory & "\VIDEO_TS") Then
            Return True
        End If

        'if ending directory in is VIDEO_TS then exit
        If UCase(Strings.Right(UCase(strDirectory), 8)) = "VIDEO_TS" Then
            Return False
        End If

        Dim strSearchFiles() As String
        Dim strFile As String
        Dim strExtension As String

        Try
            strSearchFiles = Directory.GetFiles(strDirectory)

            For Each strFile In strSearchFiles
                ' The extension is the text after the last dot. For "movie.avi", Mid starts one
                ' past the dot and takes Len minus the dot position, which gives "avi". A file
                ' with no dot yields the whole lowercased path, which matches no case.
                strExtension = LCase(Mid(strFile, InStrRev(strFile, ".") + 1, Len(strFile) - InStrRev(strFile, ".")))
                Select Case strExtension
                    Case "img", "iso", "nrg", "cue", "ccd", "cdi", "pdi"
                        'Exit if a physical image file is found
                        Return True
                End Select
            Next

            ' Both loops return True on a match, so checking disc images first does not change the
            ' result.
            For Each strFile In strSearchFiles
                strExtension = LCase(Mid(strFile, InStrRev(strFile, ".") + 1, Len(strFile) - InStrRev(strFile, ".")))
                Select Case strExtension
                    Case "avi", "asx", "mpg", "mpeg", "dvr-ms", "wmv", "mp4", "vob", "ifo", "ts", "avs"
                        Return True
                        'otherwise keep checking

                End Select
            Next

        Catch es As Exception
        End Try

        ' This is also reached when GetFiles throws, because the empty Catch swallows the error.
        Return False

    End Function
    ''' <summary>
    ''' Returns True only when a row in tblTitles has exactly this folder path. A failure to open or
    ''' query the database shows a message and returns False, the same as "not found".
    ''' </summary>
    Public Function FolderAdded(ByVal strDirectory As String) As Boolean

        'load data reader to check for folder already in databse
        Dim oleCmdSelect As OleDbCommand
        Dim oleConnection As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        oleCmdSelect = oleConnection.CreateCommand()

        Try
            oleConnection.Open()
        Catch ex As Exception
            MsgBox("Could not open database. Is the database in use?")
            Return False
        End Try

        Try
            'query database to check that the directory is not already in the database
            oleCmdSelect.CommandText = "SELECT intId FROM tblTitles WHERE nvcFolder = ?"
            oleCmdSelect.Parameters.AddWithValue("@nvcFolder", strDirectory)
            Dim oleDataReader As OleDbDataReader = oleCmdSelect.ExecuteReader
            If oleDataReader.Read Then
                'This folder is already there, so exit
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox("There was a problem checking for the folder usage.")
            Return False
        Finally
            ' Finally closes the connection even after the Return statements inside the Try.
            oleConnection.Close()
        End Try
    End Function
    Private Sub WriteImportStatusLog(ByVal strMessage As String)
        ' Each entry becomes one line, prefixed with the current date and time, appended to
        ' strImportStatus.
        strImportStatus = strImportStatus & Now & " - " & strMessage & vbNewLine
    End Sub
#End Region


#Region " Import Text File "
    '#############################################################
    '   Import text file
    '#############################################################
    Private Sub mitTextFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitTextFile.Click
        Dim frmTextImport As New FileImport

        ' FileImport.strImportFile is read as a Shared field of the FileImport class after the
        ' dialog closes, not from the frmTextImport instance.
        If frmTextImport.ShowDialog(Me) = win.DialogResult.OK And FileImport.strImportFile IsNot Nothing Then

            Dim objReader As System.IO.StreamReader
            objReader = New System.IO.StreamReader(FileImport.strImportFile)

            strImportStatus = ""

            rbtOnline.Checked = False
            rbtOffline.Checked = True

            WriteImportStatusLog(LocalizationString(10275))

            Dim strLine As String = Nothing

            Do
                strLine = objReader.ReadLine()
                If Not strLine Is Nothing Then

                    ' Each line is split on tabs. The first field is the search term, and an
                    ' optional second numeric field is a title id. Any further fields are ignored.
                    Dim strData() As String = Split(strLine, vbTab)

                    Dim intTitleId As Integer
                    Dim strSearchTerm As String
                    intTitleId = 0

                    strSearchTerm = strData(0)
                    ' A non-numeric or missing second field leaves the id at 0. A numeric one is
                    ' converted to Integer implicitly.
                    If UBound(strData) > 0 Then If IsNumeric(strData(1)) Then intTitleId = strData(1)

                    ' Blank lines and lines whose first field is empty are skipped without a log
                    ' entry.
                    If Not strSearchTerm = "" Then
                        'remove the, at the end and put at front (if it exists)
                        If Strings.Right(LCase(strSearchTerm), 5) = ", the" Then strSearchTerm = "The " & Strings.Left(strSearchTerm, Len(strSearchTerm) - 5)

                        txtSearch.Text = strSearchTerm
                        Me.PerformSearch(False)

                        If lstResults.Items.Count > 0 Then
                            lstResults.SelectedIndex = 0

                            If intTitleId <> 0 Then
                                WriteImportStatusLog(LocalizationString(10277) & """" & txtLocalTitle.Text & """" & LocalizationString(10278) & """" & strSearchTerm & """" & LocalizationString(10279) & "" & intTitleId)
                            Else
                                WriteImportStatusLog(LocalizationString(10277) & """" & txtLocalTitle.Text & """" & LocalizationString(10278) & """" & strSearchTerm & """")
                            End If

                            ' A non-zero id is passed to AddTitle together with the first search
                            ' result. No folder is attached.
                            Me.AddTitle(Nothing, intTitleId)
                        Else
                            WriteImportStatusLog(LocalizationString(10280) & """" & strSearchTerm & """" & LocalizationString(10281))
                        End If

                    End If
                End If
            Loop Until strLine Is Nothing
            objReader.Close()

            WriteImportStatusLog(LocalizationString(10276))

            Dim frmImportStatus As New ImportStatus
            frmImportStatus.ShowDialog(Me)

        End If


    End Sub
#End Region


    '#############################################################
    '   FUNCTION TO CONNECT TO SITE AND RETURN STRING
    '#############################################################

    'Function to download string from a URL
    Private Function DownloadWebDataString(ByVal strUrl As String, Optional ByVal intRetryTimes As Integer = 5, Optional ByVal intWaitTime As Integer = 1000, Optional ByVal intRetryNumber As Integer = 0) As String
        ' Each attempt has a 10000 ms timeout. The response body is decoded as UTF-8.
        Try
            Dim objWebRequest As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
            objWebRequest.Timeout = 10000
            Dim objWebResponse As WebResponse = objWebRequest.GetResponse
            Dim stmResponse As Stream = objWebResponse.GetResponseStream
            Dim encResponse As Encoding = Encoding.GetEncoding("utf-8")
            Dim recResponse As New StreamReader(stmResponse, encResponse)
            If Not objWebResponse Is Nothing Then
                ' Closed once read, so that its connection is free for the next request.
                Using objWebResponse
                    Return recResponse.ReadToEnd()
                End Using
            Else
                Throw New Exception("Could not load data from URL: " & strUrl)
            End If
        Catch ex As Exception
            ' With the defaults this makes 6 attempts, numbered 0 to 5, with 1000 ms waits between
            ' them. The status shows "Retrying connection 1" to "5". After attempt 5 fails, the
            ' status is cleared and a new exception is thrown, and the original error is not kept.
            If intRetryNumber = intRetryTimes Then
                sbpStatus.Text = ""
                Throw New Exception("Could not load data from URL: " & strUrl)
            Else
                sbpStatus.Text = "Retrying connection " & (intRetryNumber + 1)
                ' DoEvents lets the status text repaint before the UI thread sleeps.
                Application.DoEvents()
                System.Threading.Thread.Sleep(intWaitTime)
                Return DownloadWebDataString(strUrl, intRetryTimes, intWaitTime, intRetryNumber + 1)
            End If
        End Try
    End Function

    ''' <summary>
    ''' The same retry scheme as the string version applies, but the open response stream is
    ''' returned unread, so the caller is responsible for reading and closing it.
    ''' </summary>
    Private Function DownloadWebDataStream(ByVal strUrl As String, Optional ByVal intRetryTimes As Integer = 5, Optional ByVal intWaitTime As Integer = 1000, Optional ByVal intRetryNumber As Integer = 0) As Stream
        Try
            Dim objWebRequest As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
            objWebRequest.Timeout = 10000
            Dim objWebResponse As WebResponse = objWebRequest.GetResponse
            If Not objWebResponse Is Nothing Then
                Return objWebResponse.GetResponseStream
            Else
                Throw New Exception("Could not load data from URL: " & strUrl)
            End If
        Catch ex As Exception
            If intRetryNumber = intRetryTimes Then
                sbpStatus.Text = ""
                Throw New Exception("Could not load data from URL: " & strUrl)
            Else
                ' Unlike the string version, the number shown here is the zero-based retry number.
                sbpStatus.Text = "Retrying stream download " & intRetryNumber
                Application.DoEvents()
                System.Threading.Thread.Sleep(intWaitTime)
                Return DownloadWebDataStream(strUrl, intRetryTimes, intWaitTime, intRetryNumber + 1)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Posts the name/value pairs as a form and decodes the reply with Encoding.Default. The
    ''' retries are the same as in the downloads, but without DoEvents, so the status text may not
    ''' repaint during the wait.
    ''' </summary>
    Private Function UploadWebDataString(ByVal strUrl As String, ByVal nvcUploadValues As Collections.Specialized.NameValueCollection, Optional ByVal intRetryTimes As Integer = 5, Optional ByVal intWaitTime As Integer = 1000, Optional ByVal intRetryNumber As Integer = 0) As String
        Try
            Dim objWebClient As New System.Net.WebClient
            Dim ByteArray As Byte() = objWebClient.UploadValues(strUrl, "POST", nvcUploadValues)
            objWebClient.Dispose()
            Return System.Text.Encoding.Default.GetString(ByteArray)
        Catch ex As Exception
            If intRetryNumber = intRetryTimes Then
                sbpStatus.Text = ""
                Throw New Exception("Could not load data from URL: " & strUrl)
            Else
                sbpStatus.Text = "Retrying connection " & intRetryNumber
                System.Threading.Thread.Sleep(intWaitTime)
                Return UploadWebDataString(strUrl, nvcUploadValues, intRetryTimes, intWaitTime, intRetryNumber + 1)
            End If
        End Try
    End Function

    '#############################################################
    '   OPEN DATABASE
    '#############################################################

    Private Sub mitDatabaseOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mitDatabaseOpen.Click

        ' OpenDatabase returns Nothing when no file is chosen, and in that case the current
        ' database is left as it is.
        Dim strDatabasePath As String = OpenDatabase(False)
        If strDatabasePath IsNot Nothing Then
            ' The new path is stored first, then the upgrade runs, and only after that are the
            ' movie and rating combo boxes refilled.
            SetDatabasePath(strDatabasePath)
            'only if database was successful and file on system
            UpgradeDatabase()
            Me.PopulateCmbMovies()
            Me.PopulateCmbMPAARating()
        End If

    End Sub

    ''' <summary>
    ''' Bundles the inputs and output of one title lookup. Start takes no arguments, so it fits a
    ''' ThreadStart delegate.
    ''' </summary>
    Private Class LoadDataThreadArguments
        Public objDataProvider As Object
        Public strIdentifier As String
        Public xmlDocument As New System.Xml.XmlDocument
        Public Sub Start()
            ' objDataProvider is typed Object, so RetrieveTitle is bound late at run time. Its
            ' result replaces the XmlDocument created with the instance.
            xmlDocument = objDataProvider.RetrieveTitle(strIdentifier)
        End Sub
    End Class

#Region " Windows Form Designer generated code "

#End Region

End Class
