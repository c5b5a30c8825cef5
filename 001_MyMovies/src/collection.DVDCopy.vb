' Copies a DVD's VIDEO_TS folder to a target folder on a background thread and reports its
' progress. The same class also removes titles from the Jet database, writes a log, queries drives
' through WMI, starts the add and update title workers, and exposes read-only item, actor and
' director fields. IsValidDVD and IsCopyAllowed check a drive before Copy. After Copy,
' ProgressPercentage, ProgressMegaBytes, TimeRemaining, IsFinished and IsFailed read the counters
' and flags that CopyThread and CopyFile update. Because CopyThread is Shared, the copy state it
' touches is Shared too: every instance reports the one copy in progress, and a new Copy replaces
' the source and target of the previous one. AddTitle and UpdateTitle follow the same
' start-then-poll pattern through their own argument objects.
Option Strict Off

Imports System.Data.OleDb
Imports System.IO
Imports System.Management
Imports Microsoft.Win32

Partial Public Class collection

#Region "Format Html Table"

    '***************************************************************************************************************************
    ' The following private variables and procedures are used to store the html table of matched items if the UI asked
    ' to find or select items rather than display items itself.
    '***************************************************************************************************************************


#End Region

    ''' <summary>
    ''' Set once the source size is known; TimeRemaining measures elapsed seconds from this moment.
    ''' </summary>
    Private Shared datCopyStarted As DateTime
    ''' <summary>
    ''' Replaced on every WriteLog call, from both the calling thread and the copy thread.
    ''' </summary>
    Private Shared objLogger As StreamWriter
    ''' <summary>
    ''' Copy places its arguments here because the Shared CopyThread takes no parameters.
    ''' </summary>
    Private Shared strSourceDriveShared As String
    Private Shared strTargetFolderShared As String

#Region "Remove Title"

    ''' <summary>
    ''' Returns False only when the requested folder delete fails, and then nothing in the database
    ''' has changed yet. Cover files are deleted next, then the title row, then its cast rows.
    ''' </summary>
    Public Function RemoveTitle(ByVal intItemId As Integer, ByVal bolRemoveFiles As Boolean) As Boolean

        ' remove a title from the database and if requested from the HDD

        Dim strSql As String
        ' GetDatabasePath's result is joined to the file name with no separator, so it must end
        ' with one; the Covers paths below rely on the same.
        Dim conDatabase As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & _
                                                         "mymovies.mdb;")
        Dim cmdTitle As OleDbCommand
        Dim strFolderPath As String
        Dim strCover As String

        ' open connection
        conDatabase.Open()

        ' create command object
        If bolRemoveFiles = True Then
            cmdTitle = conDatabase.CreateCommand()
            cmdTitle.CommandText = "SELECT nvcFolder FROM tblTitles WHERE intId = " & intItemId
            ' ExecuteScalar gives Nothing when no row matches, and Directory.Delete then throws,
            ' so a missing title also ends here with False.
            strFolderPath = cmdTitle.ExecuteScalar()

            ' remove folder
            Try
                ' Recursive delete removes the title folder and everything under it; on failure
                ' the title row is kept so the removal can be retried.
                System.IO.Directory.Delete(strFolderPath, True)
            Catch ex As Exception
                conDatabase.Close()
                Return False
            End Try
        End If

        ' remove images
        cmdTitle = conDatabase.CreateCommand()
        cmdTitle.CommandText = "SELECT nvcCover FROM tblTitles WHERE intId = " & intItemId
        strCover = cmdTitle.ExecuteScalar()
        ' Nothing means no row was found, and an empty name means the title has no cover; either
        ' way there are no files to delete.
        If Not strCover Is Nothing Then
            If Not strCover = "" Then
                ' For a cover named abc, the files Covers\abc.jpg, tmbabc.jpg, onlabc.jpg and
                ' outabc.jpg are removed. A failed delete is ignored and skips the later ones, but
                ' the title is still removed.
                Try
                    If File.Exists(GetDatabasePath() & "Covers\" & strCover & ".jpg") Then
                        File.Delete(GetDatabasePath() & "Covers\" & strCover & ".jpg")
                    End If
                    If File.Exists(GetDatabasePath() & "Covers\tmb" & strCover & ".jpg") Then
                        File.Delete(GetDatabasePath() & "Covers\tmb" & strCover & ".jpg")
                    End If
                    If File.Exists(GetDatabasePath() & "Covers\onl" & strCover & ".jpg") Then
                        File.Delete(GetDatabasePath() & "Covers\onl" & strCover & ".jpg")
                    End If
                    If File.Exists(GetDatabasePath() & "Covers\out" & strCover & ".jpg") Then
                        File.Delete(GetDatabasePath() & "Covers\out" & strCover & ".jpg")
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        ' delete from database
        cmdTitle.CommandText = "DELETE FROM tblTitles WHERE intId = " & intItemId
        ' The command object from the cover lookup is reused for both deletes.
        cmdTitle.ExecuteNonQuery()

        ' delete cast and crew
        cmdTitle.CommandText = "DELETE FROM tblTitleActor WHERE intTitle = " & intItemId
        ' Cast and crew links are matched by intTitle and removed after the title row itself.
        cmdTitle.ExecuteNonQuery()

        conDatabase.Close()

        ' success
        Return True

    End Function

#End Region

#Region "Logging"

    ''' <summary>
    ''' Opens the log in append mode, writes one line and closes it again, so the file is not held
    ''' open between calls. Any error is swallowed, so logging never stops the caller.
    ''' </summary>
    Public Shared Sub WriteLog(ByVal strString As String)

        Try
            ' Encoding.Default is the system's ANSI code page; each line reads as the current date
            ' and time, " - ", then the message.
            objLogger = New StreamWriter(GetInstallPathShared() & "mymovies.log.txt", True, System.Text.Encoding.Default)
            objLogger.WriteLine(Now.ToString & " - " & strString)
            objLogger.Close()
        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Format Html Table"

    ''' <summary>
    ''' Prepares text for embedding in a single-quoted JavaScript string literal.
    ''' </summary>
    Public Function EscapeJavaScript(ByVal strInput As String) As String
        Dim strReturn As String
        ' Backslashes are doubled first so the backslashes added by later replacements are not
        ' doubled again; It's becomes It\'s.
        strReturn = Replace(strInput, "\", "\\")
        strReturn = Replace(strReturn, "'", "\'")
        ' A CR LF pair is replaced before lone CR and LF, so one line break becomes one \n rather
        ' than two.
        strReturn = Replace(strReturn, Chr(13) + Chr(10), "\n")
        strReturn = Replace(strReturn, Chr(13), "\n")
        strReturn = Replace(strReturn, Chr(10), "\n")
        strReturn = Replace(strReturn, ")", "\)")
        strReturn = Replace(strReturn, "(", "\(")
        Return strReturn
    End Function

    ''' <summary>
    ''' These accessors return fields filled by other members of the class; calling them does not
    ''' load anything.
    ''' </summary>
    Public Function ItemTitle() As String
        Return strItemTitle
    End Function

    Public Function ItemOriginalTitle() As String
        Return strItemOriginalTitle
    End Function

    Public Function ItemDescription() As String
        Return strItemDescription
    End Function

    Public Function ItemDirector() As String
        Return strItemDirector
    End Function

    Public Function ItemYear() As Integer
        Return intItemYear
    End Function

    Public Function ItemDVDRelease() As String
        Return strItemDVDRelease
    End Function

    Public Function ItemRating() As Integer
        Return intItemRating
    End Function

    Public Function ItemRuntime() As Integer
        Return intItemRuntime
    End Function

    Public Function ItemCover() As String
        Return strItemCover
    End Function

    Public Function ItemCoverWidth() As Integer
        Return intItemCoverWidth
    End Function

    Public Function ItemCoverHeight() As Integer
        Return intItemCoverHeight
    End Function

    Public Function ItemGenre() As String
        Return strItemGenre
    End Function

    ''' <summary>
    ''' Returns the GUID in its default 36-character hyphenated form.
    ''' </summary>
    Public Function GetNewGuid() As String

        Return System.Guid.NewGuid.ToString

    End Function

    Public Function ItemOnline() As Boolean
        Return bolItemOnline
    End Function

    Public Function ItemWatched() As Boolean
        Return bolItemWatched
    End Function

    Public Function ItemDiscNumber() As Integer
        Return intItemDiscNumber
    End Function

    Public Function ItemFolder() As String
        Return strItemFolder
    End Function

    Public Function ItemTrailer() As String
        Return strItemTrailer
    End Function

    Public Function ItemMPAARating() As String
        Return strItemMPAARating
    End Function

    Public Function ItemMPAARatingCause() As String
        Return strItemMPAARatingCause
    End Function

    Public Function ItemDataProvider() As String
        Return strItemDataProvider
    End Function

    Public Function ActorName() As String
        Return strActorName
    End Function

    Public Function ActorPhoto() As String
        Return strActorPhoto
    End Function

    Public Function ActorPhotoWidth() As Integer
        Return intActorPhotoWidth
    End Function

    Public Function ActorPhotoHeight() As Integer
        Return intActorPhotoHeight
    End Function

    Public Function ActorBiography() As String
        Return strActorBiography
    End Function

    Public Function DirectorName() As String
        Return strDirectorName
    End Function

    Public Function DirectorPhoto() As String
        Return strDirectorPhoto
    End Function

    Public Function DirectorPhotoWidth() As Integer
        Return intDirectorPhotoWidth
    End Function

    Public Function DirectorPhotoHeight() As Integer
        Return intDirectorPhotoHeight
    End Function

    Public Function DirectorBiography() As String
        Return strDirectorBiography
    End Function

    Public Function GetFocusTableHTML() As String

        Return strFocusTableHtml

    End Function

    ''' <summary>
    ''' Returns the same field as GetFocusTableHTML.
    ''' </summary>
    Public Function GetFocusSearchTableHTML() As String

        Return strFocusTableHtml

    End Function


#End Region

#Region "Disk and File System"


    ''' <summary>
    ''' With no As clause this returns Object: the raw WMI VolumeName value, or Nothing when the
    ''' property is not found.
    ''' </summary>
    Public Function GetVolumeName(ByVal strSourceDrive As String)

        ' A drive given as "D:\" is cut to "D:", the form WMI uses as deviceid.
        If Len(strSourceDrive) = 3 Then strSourceDrive = Left(strSourceDrive, 2)

        Dim objDrive As New System.Management.ManagementObject("win32_logicaldisk.deviceid=""" & strSourceDrive & """")
        Dim objProperties As PropertyDataCollection = objDrive.Properties
        Dim objProperty As PropertyData

        For Each objProperty In objProperties
            If objProperty.Name = "VolumeName" Then
                Return objProperty.Value
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns 0 for a compact disc drive that has VIDEO_TS\VIDEO_TS.IFO, -2 for a compact disc
    ''' without that file, and -1 for any other drive type.
    ''' </summary>
    Public Function IsValidDVD(ByVal strSourceDrive As String) As Integer

        If Len(strSourceDrive) = 3 Then strSourceDrive = Left(strSourceDrive, 2)

        If Drive_GetType(strSourceDrive) = "Compact Disc" Then
            If File.Exists(strSourceDrive & "\VIDEO_TS\VIDEO_TS.IFO") Then
                Return 0
            Else
                Return -2 ' Video_TS.ifo not present
            End If
        Else
            Return -1 ' not a compact disc
        End If

    End Function

    ''' <summary>
    ''' Uses the same codes as IsValidDVD, plus -3 when the target folder does not exist; an
    ''' existing target always yields 0.
    ''' </summary>
    Public Function IsCopyAllowed(ByVal strSourceDrive As String, ByVal strTargetFolder As String) As Integer

        Dim strTargetRoot As String

        WriteLog("IsCopyAllowed - SourceDrive '" & strSourceDrive & "' TargetFolder '" & strTargetFolder & "'")

        If Len(strSourceDrive) = 3 Then strSourceDrive = Left(strSourceDrive, 2)
        WriteLog("IsCopyAllowed - SourceDrive Changed To: '" & strSourceDrive & "'")

        If Drive_GetType(strSourceDrive) = "Compact Disc" Then
            If File.Exists(strSourceDrive & "\VIDEO_TS\VIDEO_TS.IFO") Then

                If Directory.Exists(strTargetFolder) = True Then

                    ' For \\server\share\movies the root is \\server\share, so the first two
                    ' characters are "\\" and only a log line differs from the local case.
                    strTargetRoot = Left(Directory.GetDirectoryRoot(strTargetFolder), 2)
                    If strTargetRoot = "\\" Then
                        WriteLog("IsCopyAllowed Returns 0 - UNC Path")
                        Return 0 'return 0 because we cant check path or free space
                    Else

                        Return 0

                    End If
                Else
                    WriteLog("IsCopyAllowed Returns -3")
                    Return -3 'Targetfolder doesnt exist
                End If
            Else
                WriteLog("IsCopyAllowed Returns -2")
                Return -2 ' Video_TS.ifo not present
            End If
        Else
            WriteLog("IsCopyAllowed Returns -1")
            Return -1 ' not a compact disc
        End If

    End Function

    ''' <summary>
    ''' CreateDirectory creates any missing parent folders and succeeds if the folder already
    ''' exists; False means it threw.
    ''' </summary>
    Public Function CreateTargetFolder(ByVal strTargetFolder As String) As Boolean

        WriteLog("CreateTargetFolder: '" & strTargetFolder & "'")

        Try
            Directory.CreateDirectory(strTargetFolder)
        Catch ex As Exception
            WriteLog("CreateTargetFolder Failed: " & ex.Message)
            Return False
        End Try

        WriteLog("CreateTargetFolder Success")
        Return True

    End Function

    ''' <summary>
    ''' Assigning the Double quotients to Long rounds them; 5,242,880 of 10,485,760 bytes gives "5
    ''' MB / 10 MB".
    ''' </summary>
    Public Function ProgressMegaBytes() As String

        Dim intMBTotalFinishedBytes As Long
        Dim intMBTotalSourceBytes As Long

        Try
            intMBTotalFinishedBytes = intTotalFinishedBytes / 1024 / 1024
            intMBTotalSourceBytes = intTotalSourceBytes / 1024 / 1024
            Return intMBTotalFinishedBytes.ToString & " MB / " & intMBTotalSourceBytes.ToString & " MB"
        Catch ex As Exception
            Return "? MB"
        End Try

    End Function

    ''' <summary>
    ''' Same as ProgressMegaBytes, but divides once; 1,536 bytes shows as 2 KB after rounding.
    ''' </summary>
    Public Function ProgressKiloBytes() As String

        Dim intKBTotalFinishedBytes As Long
        Dim intKBTotalSourceBytes As Long

        Try
            intKBTotalFinishedBytes = intTotalFinishedBytes / 1024
            intKBTotalSourceBytes = intTotalSourceBytes / 1024
            Return intKBTotalFinishedBytes.ToString & " KB / " & intKBTotalSourceBytes.ToString & " KB"
        Catch ex As Exception
            Return "? KB"
        End Try

    End Function

    ''' <summary>
    ''' Extrapolates linearly from elapsed time: 25% done after 60 seconds leaves (60 / 25) * 75 =
    ''' 180 seconds, shown as "3:00". Any exception yields "0:00".
    ''' </summary>
    Public Function TimeRemaining() As String

        ' time remaining in hh:mm:ss

        Dim strReturn As String
        Dim intMinutes As Integer
        Dim intSeconds As Integer

        Dim dblPercent As Double
        Dim dblPercentRemaining As Double
        Dim dblRemainingDateDiff As Double

        Dim strMinutes As String
        Dim strSeconds As String

        Try
            ' Nothing copied yet means no rate to extrapolate from; this also avoids dividing by a
            ' zero percentage.
            If intTotalFinishedBytes > 0 Then
                dblPercent = (intTotalFinishedBytes / intTotalSourceBytes) * 100
                dblPercentRemaining = 100 - ((intTotalFinishedBytes / intTotalSourceBytes) * 100)
                dblRemainingDateDiff = (DateDiff(DateInterval.Second, datCopyStarted, Now) / dblPercent) * dblPercentRemaining

                ' Minutes are floored, and the rest is converted to Integer with rounding: 125.6
                ' seconds gives 2 minutes and 6 seconds.
                intMinutes = Math.Floor(dblRemainingDateDiff / 60)
                intSeconds = dblRemainingDateDiff - (intMinutes * 60)

                strMinutes = intMinutes.ToString
                strSeconds = intSeconds.ToString
                If Len(strSeconds) = 0 Then strSeconds = "00"
                ' Pads single-digit seconds, so 7 becomes "07".
                If Len(strSeconds) = 1 Then strSeconds = "0" & strSeconds

                strReturn = strMinutes & ":" & strSeconds

            Else
                strReturn = "0:00"
            End If

        Catch ex As Exception
            strReturn = "0:00"
        End Try

        Return strReturn

    End Function

    ''' <summary>
    ''' Converting the quotient to Integer rounds it; a zero source total makes the calculation
    ''' throw, and -1 is returned instead.
    ''' </summary>
    Public Function ProgressPercentage() As Integer

        Dim intPercent As Integer

        Try
            intPercent = (intTotalFinishedBytes / intTotalSourceBytes) * 100
        Catch ex As Exception
            intPercent = -1
        End Try

        Return intPercent

    End Function

    ''' <summary>
    ''' Both flags are set by CopyThread. IsFailed is meaningful only once IsFinished is True.
    ''' </summary>
    Public Function IsFinished() As Boolean
        Return bolFinished
    End Function

    Public Function IsFailed() As Boolean
        Return bolFailed
    End Function
#End Region

#Region "Add Title"

    ''' <summary>
    ''' Starts adding the provider's title to the collection on a worker thread, online with its
    ''' folder or offline with its disc number; AddTitleProcessDescription, AddTitleFinished and
    ''' AddTitleFailed follow it. A provider that isn't loaded fails at once.
    ''' </summary>
    Public Sub AddTitle(ByVal strDataProviderName As String, ByVal strIdentifier As String, ByVal bolOnline As Boolean, ByVal strFolder As String, ByVal intDiscNumber As Integer)
        ' Data providers are loaded lazily on the first add or update.
        If hshDataProviders.Count = 0 Then LoadDataProviders()
        objAddThreadArguments = New AddTitleThreadArguments
        objAddThreadArguments.objDataProvider = hshDataProviders.Item(strDataProviderName)
        objAddThreadArguments.strIdentifier = strIdentifier
        objAddThreadArguments.bolOnline = bolOnline
        objAddThreadArguments.strFolder = strFolder
        objAddThreadArguments.intDiscNumber = intDiscNumber
        ' A name with no matching provider leaves Nothing here, and the flags are set at once so
        ' pollers see a finished failure without a thread being started.
        If objAddThreadArguments.objDataProvider Is Nothing Then
            objAddThreadArguments.bolFinished = True
            objAddThreadArguments.bolFailed = True
        Else
            ' The thread is bound to this arguments object. A later AddTitle replaces the field,
            ' so pollers follow the newer run while the older thread keeps its own object.
            Call New System.Threading.Thread(AddressOf objAddThreadArguments.Start).Start()
        End If
    End Sub

    Public Function AddTitleProcessDescription() As String

        Return objAddThreadArguments.strProcessDescription

    End Function

    Public Function AddTitleFinished() As Boolean

        Return objAddThreadArguments.bolFinished

    End Function

    Public Function AddTitleFailed() As Boolean

        Return objAddThreadArguments.bolFailed

    End Function

#End Region

#Region "Update Title"

    ''' <summary>
    ''' Starts updating title intTitleId from the provider's title on a worker thread;
    ''' UpdateTitleProcessDescription, UpdateTitleFinished and UpdateTitleFailed follow it. A
    ''' provider that isn't loaded fails at once.
    ''' </summary>
    Public Sub UpdateTitle(ByVal strDataProviderName As String, ByVal strIdentifier As String, ByVal intTitleId As Integer)
        ' Mirrors AddTitle, with the title id in place of the folder and disc number.
        If hshDataProviders.Count = 0 Then LoadDataProviders()
        objUpdateThreadArguments = New UpdateTitleThreadArguments
        objUpdateThreadArguments.objDataProvider = hshDataProviders.Item(strDataProviderName)
        objUpdateThreadArguments.strIdentifier = strIdentifier
        objUpdateThreadArguments.intTitleId = intTitleId
        If objUpdateThreadArguments.objDataProvider Is Nothing Then
            objUpdateThreadArguments.bolFinished = True
            objUpdateThreadArguments.bolFailed = True
        Else
            ' As in AddTitle, a later UpdateTitle redirects pollers to its own new arguments
            ' object.
            Call New System.Threading.Thread(AddressOf objUpdateThreadArguments.Start).Start()
        End If
    End Sub

    Public Function UpdateTitleProcessDescription() As String

        Return objUpdateThreadArguments.strProcessDescription

    End Function

    Public Function UpdateTitleFinished() As Boolean

        Return objUpdateThreadArguments.bolFinished

    End Function

    Public Function UpdateTitleFailed() As Boolean

        Return objUpdateThreadArguments.bolFailed

    End Function

#End Region

#Region "Copy DVD"

    ''' <summary>
    ''' The drive is stored as given, not cut to two characters as IsCopyAllowed does.
    ''' </summary>
    Public Sub Copy(ByVal strSourceDrive As String, ByVal strTargetFolder As String)

        ' initiates the copy of a dvd, runs asynchronously

        WriteLog("Copy - SourceDrive '" & strSourceDrive & "' TargetFolder '" & strTargetFolder & "'")

        ' Must be set before the thread starts, since CopyThread reads these fields on entry.
        strSourceDriveShared = strSourceDrive
        strTargetFolderShared = strTargetFolder

        Dim thdCopy As Threading.Thread
        WriteLog("Copy - Creating DVD Thread")
        ' The name helps identify the thread in a debugger.
        thdCopy = New System.Threading.Thread(AddressOf CopyThread)
        thdCopy.Name = "Copy DVD Thread"
        thdCopy.Start()

    End Sub

    ''' <summary>
    ''' Sizes every file in the source VIDEO_TS, then copies each one through CopyFile. The first
    ''' failure stops the run and deletes the target VIDEO_TS. Every path ends by setting
    ''' bolFinished, which is what pollers wait for.
    ''' </summary>
    Private Shared Sub CopyThread()

        WriteLog("CopyThread")

        Dim strFiles() As String
        Dim strFile As String
        Dim objSourceFileInfo As FileInfo

        Dim strSourceFile As String
        Dim strTargetFile As String

        Dim strSourceFolder As String
        Dim strTargetFolder As String

        ' source and target folder
        strSourceFolder = strSourceDriveShared & "\VIDEO_TS"
        strTargetFolder = strTargetFolderShared

        ' create target folder - only the parent folder, not the VIDEO_TS folder
        WriteLog("CopyThread - CreateDirectory '" & strTargetFolder & "\VIDEO_TS" & "'")
        Try
            ' CreateDirectory also creates the target folder itself if it is missing.
            System.IO.Directory.CreateDirectory(strTargetFolder & "\VIDEO_TS")

            ' update target folder to reflect the VIDEO_TS folder
            strTargetFolder = strTargetFolder & "\VIDEO_TS"

            ' Only files directly inside VIDEO_TS are counted and copied; subfolders are not.
            intTotalSourceBytes = 0

            ' get all the files
            strFiles = Directory.GetFiles(strSourceFolder)

            ' get total file size
            For Each strSourceFile In strFiles
                objSourceFileInfo = New FileInfo(strSourceFile)
                intTotalSourceBytes = intTotalSourceBytes + objSourceFileInfo.Length
            Next
            WriteLog("CopyThread - Total File Size '" & intTotalSourceBytes.ToString & "'")

            ' reset progress
            intTotalFinishedBytes = 0
            ' The clock starts after sizing, so time spent sizing does not count toward
            ' TimeRemaining.
            datCopyStarted = Now

            ' copy files
            bolFinished = False
            ' Flags from an earlier run are reset only here, after the size has been computed.
            bolFailed = False

            ' copy all files
            For Each strSourceFile In strFiles

                ' get only the filename
                strFile = Right$(strSourceFile, Len(strSourceFile) - InStrRev(strSourceFile, IO.Path.DirectorySeparatorChar))

                ' For D:\VIDEO_TS\VTS_01_1.VOB the last separator is at position 12 of 24, so the
                ' right 12 characters give VTS_01_1.VOB.
                WriteLog("CopyThread - CopyFile '" & strSourceFile & "' - TargetFolder '" & strTargetFolder & "\" & strFile & "'")
                ' CopyFile catches its own errors and reports them only through False.
                If CopyFile(strSourceFile, strTargetFolder & "\" & strFile) = False Then
                    ' if copy fails, we stop the thread and delete the folder
                    WriteLog("CopyThread - Copy Failed")
                    bolFinished = True
                    bolFailed = True

                    ' delete folder
                    WriteLog("CopyThread - Deleting Folder")
                    ' Only the VIDEO_TS folder that the copy writes to is deleted, with the files
                    ' copied before the failure; the rest of the folder passed to Copy stays.
                    System.IO.Directory.Delete(strTargetFolder, True)
                    Exit For
                Else
                    ' success
                End If

            Next
        Catch ex As Exception
            ' The disc is gone or the target can't be written. A throw here, on the copy thread,
            ' would end the program, so the copy ends failed.
            WriteLog("CopyThread - Failed: " & ex.Message)
            ' bolFinished is set after the Try block, so it follows this flag on every path.
            bolFailed = True
        End Try

        WriteLog("CopyThread - Ending")
        ' Set last so that a poller seeing True also sees the final bolFailed value.
        bolFinished = True

    End Sub

    ''' <summary>
    ''' Streams one file in fixed chunks, adding each chunk to the shared finished-byte counter so
    ''' progress updates while a large file copies.
    ''' </summary>
    Private Shared Function CopyFile(ByVal OldFile As String, ByVal NewFile As String) As Boolean

        WriteLog("CopyFile '" & OldFile & "' - Target '" & NewFile & "'")

        Dim OldFileStream As FileStream = Nothing, NewFileStream As FileStream = Nothing

        ' open file
        Try

            ' buffer for reading and writing, smaller is slower
            Dim Buffer(2048) As Byte

            ' Buffer(2048) holds 2049 bytes, because VB array bounds are inclusive.
            OldFileStream = New FileStream(OldFile, FileMode.Open, FileAccess.Read)
            ' FileMode.Create overwrites an existing target file.
            NewFileStream = New FileStream(NewFile, FileMode.Create, FileAccess.Write)

            Dim Read As Integer
            While True
                System.Array.Clear(Buffer, 0, Buffer.Length)
                ' Read returns 0 only at the end of the source; the zero-length write before the
                ' exit check changes nothing.
                Read = OldFileStream.Read(Buffer, 0, Buffer.Length)
                NewFileStream.Write(Buffer, 0, Read)
                ' Accumulates across all files of a copy; CopyThread resets it to zero before the
                ' first file.
                intTotalFinishedBytes = intTotalFinishedBytes + Read
                If Read <= 0 Then Exit While
            End While

            OldFileStream.Close()
            NewFileStream.Close()

            Return True

        Catch ex As Exception
            ' Both streams are closed with their own errors ignored, then False tells CopyThread
            ' to abandon the copy.
            WriteLog("CopyFile Failed: " & ex.Message)
            If Not OldFileStream Is Nothing Then
                Try
                    OldFileStream.Close()
                Catch ex_close As Exception
                End Try
            End If
            If Not NewFileStream Is Nothing Then
                Try
                    NewFileStream.Close()
                Catch ex_close As Exception
                End Try
            End If
            WriteLog("CopyFile Return False")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Expects a deviceid such as "D:". If no disk matches, the result stays 0.
    ''' </summary>
    Private Function Drive_GetTotalSize(ByVal strDrive As String) As Long

        ' determines the total size of a drive

        Dim objDrive As System.Management.ManagementObject
        Dim objDriveList As ManagementObjectSearcher
        Dim objQuery As SelectQuery
        Dim intTotalSize As UInt64

        objQuery = New SelectQuery("SELECT Size FROM win32_logicaldisk where deviceid = '" & strDrive & "'")
        objDriveList = New ManagementObjectSearcher(objQuery)

        intTotalSize = Convert.ToUInt64(0)

        For Each objDrive In objDriveList.Get
            intTotalSize = objDrive.Properties("Size").Value
        Next

        Return Convert.ToInt64(intTotalSize)

    End Function

    ''' <summary>
    ''' Same query shape as Drive_GetTotalSize, reading FreeSpace instead of Size.
    ''' </summary>
    Private Function Drive_GetFreeSpace(ByVal strDrive As String) As Long

        ' determines the free space of a drive

        Dim objDrive As System.Management.ManagementObject
        Dim objDriveList As ManagementObjectSearcher
        Dim objQuery As SelectQuery
        Dim intFreeSpace As UInt64

        objQuery = New SelectQuery("SELECT FreeSpace FROM win32_logicaldisk where deviceid = '" & strDrive & "'")
        objDriveList = New ManagementObjectSearcher(objQuery)

        intFreeSpace = Convert.ToUInt64(0)

        For Each objDrive In objDriveList.Get
            intFreeSpace = objDrive.Properties("FreeSpace").Value
        Next

        Return Convert.ToInt64(intFreeSpace)

    End Function

    ''' <summary>
    ''' Maps the WMI DriveType code to text. No matching disk, or a code above 6, leaves "Unknown".
    ''' </summary>
    Public Function Drive_GetType(ByVal strDrive As String) As String

        ' determines the type of a drive

        WriteLog("Drive_GetType: '" & strDrive & "'")

        Dim objDrive As System.Management.ManagementObject
        Dim objDriveList As ManagementObjectSearcher
        Dim objQuery As SelectQuery
        Dim intDriveType As UInt32
        Dim strReturn As String

        objQuery = New SelectQuery("SELECT DriveType FROM win32_logicaldisk where deviceid = '" & strDrive & "'")
        objDriveList = New ManagementObjectSearcher(objQuery)

        strReturn = "Unknown"

        For Each objDrive In objDriveList.Get
            intDriveType = objDrive.Properties("DriveType").Value

            ' Code 5 gives "Compact Disc", the value IsValidDVD and IsCopyAllowed test for.
            Select Case Convert.ToInt32(intDriveType)
                Case Is = 0
                    strReturn = "Unknown"
                Case Is = 1
                    strReturn = "No Root Directory"
                Case Is = 2
                    strReturn = "Removable Disk"
                Case Is = 3
                    strReturn = "Local Disk"
                Case Is = 4
                    strReturn = "Network Drive"
                Case Is = 5
                    strReturn = "Compact Disc"
                Case Is = 6
                    strReturn = "RAM Disk"
            End Select
        Next

        WriteLog("Drive_GetType Return '" & strReturn & "'")
        Return strReturn

    End Function


#End Region

    ''' <summary>
    ''' Builds a list joined by "|"; with drives D: and E: the loop builds "D:\|E:\|", and the
    ''' trailing bar is cut to give "D:\|E:\".
    ''' </summary>
    Public Function DVDDrives() As String

        ' Gets all DVD drives and returns them as collection

        Dim objDrive As System.Management.ManagementObject
        Dim objDriveList As ManagementObjectSearcher
        Dim objQuery As SelectQuery
        Dim strDrive As String
        Dim strReturn As String

        objQuery = New SelectQuery("SELECT deviceid FROM win32_logicaldisk where DriveType = 5")
        objDriveList = New ManagementObjectSearcher(objQuery)

        For Each objDrive In objDriveList.Get
            strDrive = objDrive.Properties("deviceid").Value
            strReturn = strReturn & strDrive & "\|"
        Next

        ' strReturn starts as Nothing, which VB treats as equal to "", so a system without DVD
        ' drives returns "".
        If Not strReturn = "" Then
            Return Mid(strReturn, 1, Len(strReturn) - 1)
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Reads folders stored under a registry key as a FolderCount value plus Folder0, Folder1 and
    ''' so on. An unknown key type returns Nothing; an empty path or a missing key or count returns
    ''' an empty list.
    ''' </summary>
    Private Function GetConfigurationFolderCollection(ByVal strPath As String, Optional ByVal strType As String = "LocalMachine") As ArrayList

        ' get the folder collection

        Dim objReturn As New ArrayList
        Dim objMachineRoot As RegistryKey

        ' choose key
        If strType = "LocalMachine" Then
            objMachineRoot = Registry.LocalMachine
        ElseIf strType = "CurrentUser" Then
            objMachineRoot = Registry.CurrentUser
        Else
            Return Nothing
        End If

        ' open key
        If Not objMachineRoot Is Nothing Then

            ' check if key empty
            If strPath = "" Then Return objReturn

            ' get key
            Dim objKey As RegistryKey = objMachineRoot.OpenSubKey(strPath, False)
            Dim intCount As Integer

            If Not objKey Is Nothing Then

                ' check if key is null = folder does not exist
                If objKey.GetValue("FolderCount") Is Nothing Then Return objReturn

                ' loop sub folder

                For intCount = 0 To CInt(objKey.GetValue("FolderCount")) - 1
                    ' Missing entries are skipped; FolderCount 3 with Folder1 absent returns two
                    ' folders.
                    If Not objKey.GetValue("Folder" & intCount) Is Nothing Then

                        ' add folder
                        objReturn.Add(objKey.GetValue("Folder" & intCount))

                    End If
                Next

            End If

        End If

        Return objReturn

    End Function

End Class
