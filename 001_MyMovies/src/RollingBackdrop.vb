' Rotates the backdrop image of one disc title or TV episode on a timer. StartRoll stores the
' item, prepares the timer and starts LoadFirst on a worker thread. LoadFirst uses the database
' and the file system to decide whether local backdrop or fan-art files exist, and then enables
' the timer. Each tick disables the timer and runs LoadNext on another worker thread, which picks
' the next image, assigns it to the item's Backdrop and re-enables the timer, so ticks do not
' overlap. LoadFirst sets the location, serie id, flags and folder lists, and later LoadNext calls
' read them, while the two counters carry the position from one tick to the next.
Imports Microsoft.MediaCenter.UI
Imports System.Threading
Imports System.IO


Public Class RollingBackdrop
    Inherits ModelItem

    ''' <summary>
    ''' Serie guid read for a TV episode; it names the cached TVBackdrops files when no local images
    ''' were found. It stays empty if the episode query returns no row.
    ''' </summary>
    Private strSerieWebServiceId As String = ""
    ''' <summary>
    ''' Holds a folder for a disc title, or the full media file path for a TV episode; local image
    ''' names are built from it.
    ''' </summary>
    Private strLocation As String = Nothing
    ''' <summary>
    ''' Box-set folders that hold backdrop.jpg, each added once.
    ''' </summary>
    Private aryLocationsBackdropFiles As New ArrayList
    ''' <summary>
    ''' Set by LoadFirst when local backdrop images exist; in LoadNext it takes precedence over fan
    ''' art and over cached downloads.
    ''' </summary>
    Private bolLocationBackdropFiles As Boolean = False
    ''' <summary>
    ''' Box-set folders that hold fanart.jpg, each added once.
    ''' </summary>
    Private aryLocationsFanArtFiles As New ArrayList
    Private bolLocationFanArtFiles As Boolean = False

    ''' <summary>
    ''' Position in the roll for single titles and episodes: 1 means the unnumbered image, and n
    ''' above 1 means backdrop(n-1).jpg locally or &lt;id&gt;-n.jpg in the cache. It wraps past
    ''' RollBackdropLimit, and a missing file sets it to 0 so the next tick starts at 1.
    ''' </summary>
    Private intRollBackdropNumber As Integer = 1
    ''' <summary>
    ''' One-based index into the box-set list for the next tick.
    ''' </summary>
    Private intBoxSetBackdropNumber As Integer = 1
    ''' <summary>
    ''' Lazily built list of BoxSetBackdrop entries (movie id, number) for box sets without local
    ''' images.
    ''' </summary>
    Private aryBoxSetBackdrops As New ArrayList
    ''' <summary>
    ''' Lazily built list of local image paths for box sets, filled from the backdrop folders or the
    ''' fan-art folders, whichever flag wins.
    ''' </summary>
    Private aryBoxSetBackdropFiles As New ArrayList
    ''' <summary>
    ''' Item whose Backdrop is replaced on each tick; its Type selects the disc-title or TV-episode
    ''' logic.
    ''' </summary>
    Private itmMediaDatabaseItem As MyMovies.MediaDatabaseItem
    Private tmrTimer As Microsoft.MediaCenter.UI.Timer

    ''' <summary>
    ''' RollBackdropInterval is read in seconds with a default of 10, so the interval becomes 10000
    ''' ms. This method does not enable the timer; LoadFirst sets Enabled to True only if rolling is
    ''' allowed.
    ''' </summary>
    Public Sub StartRoll(ByVal MediaDatabaseItem As MyMovies.MediaDatabaseItem)

        WriteLog("MCML.RollingBackdrop.StartRoll.Thread-" & Thread.CurrentThread.Name, 255, "log.txt", True)

        itmMediaDatabaseItem = MediaDatabaseItem
        tmrTimer = New Microsoft.MediaCenter.UI.Timer(Me)
        AddHandler tmrTimer.Tick, AddressOf tmrTimer_Tick
        tmrTimer.Interval = CInt(GetUserConfiguration("RollBackdropInterval", "MCML Interface", 10, Nothing)) * 1000
        ' The database and file checks run off the calling thread.
        Dim thr As New Thread(AddressOf Me.LoadFirst)
        thr.Name = "LoadFirst"
        thr.Start()

    End Sub

    Public Sub LoadFirst()

        WriteLog("MCML.RollingBackdrop.LoadFirst.Thread-" & Thread.CurrentThread.Name, 255, "log.txt", True)

        Dim yes As Boolean = False
        Dim CanEnableRollBackdrops As Boolean = False

        ' Both the host check and the RollBackdropEnabled setting (default 1) must pass. Otherwise
        ' nothing is loaded and the timer is never enabled.
        CanEnableRollBackdrops = Application.Current.ConfirmPoints(2500, 0, True, True)

        If CanEnableRollBackdrops = True Then
            If CInt(GetUserConfiguration("RollBackdropEnabled", "MCML Interface", 1, Nothing)) = 1 Then
                yes = True
            End If
        End If

        If yes = True Then

            WriteLog("MCML.RollingBackdrop.LoadFirst.Thread-" & Thread.CurrentThread.Name & " - Rolling backdrops are enabled.", 255, "log.txt", True)

            Dim rdrItems As Data.Common.DbDataReader
            Dim conTitle As Data.Common.DbConnection
            Dim cmdTitle As Data.Common.DbCommand
            ' One connection object serves whichever branch runs. A failed open is reported
            ' through CaughtException, and the State check then skips the query.
            conTitle = Data.Common.DbProviderFactories.GetFactory(MyMovies.Common.GetDatabaseProviderName).CreateConnection()
            conTitle.ConnectionString = MyMovies.Common.GetConnectionString(5, Nothing)
            ' A disc in the drive skips the location lookup, so LoadNext falls back to cached
            ' downloads by movie id; the timer is still enabled below.
            If itmMediaDatabaseItem.Type = "DiscTitle" Then
                If itmMediaDatabaseItem.IsDiscInDrive = False Then

                    WriteLog("MCML.RollingBackdrop.LoadFirst.Thread-" & Thread.CurrentThread.Name & " - Item is not a disc. Checking it's locations to see if we should use local files.", 255, "log.txt", True)

                    Try
                        MyMovies.Database.OpenConn(conTitle, True)
                    Catch ex As System.Exception
                        Application.Current.CaughtException(ex)
                    End Try
                    If conTitle.State = ConnectionState.Open Then
                        cmdTitle = conTitle.CreateCommand
                        ' Four unioned selects: side A and, for double-sided discs, side B of this
                        ' title's discs, then the same for each title linked to it in
                        ' tblTitleSeries. Hidden sides are left out, and only location kinds 1 and
                        ' 6 count. The id goes through CInt before it is joined into the text.
                        cmdTitle.CommandText = "(SELECT nvcLocation FROM tblDiscs TDA WHERE intTitle = " & _
                            CInt(itmMediaDatabaseItem.objId) & _
                            " AND bitHideSideA = 0 AND (intLocation = 1 OR intLocation = 6)) UNION ALL (SELECT nvcLocationSideB FROM tblDiscs TDB WHERE intTitle = " & _
                            CInt(itmMediaDatabaseItem.objId) & _
                            " AND bitHideSideB = 0 AND (intLocationSideB = 1 OR intLocationSideB = 6) AND bitDoubleSided = 1) UNION ALL (SELECT nvcLocation FROM tblDiscs TDA WHERE intTitle IN (SELECT intTitleSerie FROM tblTitleSeries WHERE intTitle = " & _
                            CInt(itmMediaDatabaseItem.objId) & ") AND bitHideSideA = 0 AND (intLocation = 1 OR intLocation = 6)) UNION ALL (SELECT nvcLocationSideB FROM tblDiscs TDB WHERE intTitle IN (SELECT intTitleSerie FROM tblTitleSeries WHERE intTitle = " & _
                            CInt(itmMediaDatabaseItem.objId) & ") AND bitHideSideB = 0 AND (intLocationSideB = 1 OR intLocationSideB = 6) AND bitDoubleSided = 1)"
                        rdrItems = MyMovies.Database.ExecuteReader(cmdTitle, True, True)
                        While rdrItems.Read
                            ' A NULL row keeps the previous value. For a single title the loop
                            ' ends at the first folder with images, and the single-title branch
                            ' of LoadNext builds its paths from it.
                            If rdrItems.IsDBNull(0) = False Then strLocation = rdrItems.GetString(0)

                            If strLocation <> "" Then
                                If Directory.Exists(strLocation) Then
                                    ' Box set (child items present): every folder with
                                    ' backdrop.jpg or fanart.jpg is collected, so all rows are
                                    ' read, and one folder may land in both lists.
                                    If itmMediaDatabaseItem.intChildItems > 0 Then
                                        If File.Exists(strLocation & "\" & "backdrop.jpg") = True Then
                                            bolLocationBackdropFiles = True
                                            If aryLocationsBackdropFiles.Contains(strLocation) = False Then
                                                aryLocationsBackdropFiles.Add(strLocation)
                                            End If
                                        End If
                                        If File.Exists(strLocation & "\" & "fanart.jpg") = True Then
                                            bolLocationFanArtFiles = True
                                            If aryLocationsFanArtFiles.Contains(strLocation) = False Then
                                                aryLocationsFanArtFiles.Add(strLocation)
                                            End If
                                        End If
                                    Else
                                        ' A single title needs both the unnumbered image and the
                                        ' first numbered one, e.g. backdrop.jpg and backdrop1.jpg,
                                        ' before the folder counts as local.
                                        If File.Exists(strLocation & "\" & "backdrop.jpg") = True And File.Exists(strLocation & "\" & "backdrop1.jpg") = True Then
                                            bolLocationBackdropFiles = True
                                        End If
                                        If File.Exists(strLocation & "\" & "fanart.jpg") = True And File.Exists(strLocation & "\" & "fanart1.jpg") = True Then
                                            bolLocationFanArtFiles = True
                                        End If
                                        ' LoadNext builds its paths from strLocation, so it stays at the
                                        ' first folder that has the images.
                                        If bolLocationBackdropFiles Or bolLocationFanArtFiles Then Exit While
                                    End If

                                End If
                            End If

                        End While
                        rdrItems.Close()
                        MyMovies.Database.CloseConn(conTitle, True)
                    End If
                End If
            ElseIf itmMediaDatabaseItem.Type = "TVEpisode" Then
                Try
                    MyMovies.Database.OpenConn(conTitle, True)
                Catch ex As System.Exception
                    Application.Current.CaughtException(ex)
                End Try
                If conTitle.State = ConnectionState.Open Then
                    cmdTitle = conTitle.CreateCommand
                    ' Quotes in the web service id are doubled so the value stays inside the SQL
                    ' string literal. Only episodes with a non-empty path match, and only the
                    ' first row is read.
                    cmdTitle.CommandText = "SELECT tblEpisodePersonal.nvcPath, tblEpisodeGlobal.guidSerie FROM tblEpisodePersonal, tblEpisodeGlobal WHERE tblEpisodePersonal.guidEpisode = tblEpisodeGlobal.guid AND tblEpisodeGlobal.guid = '" & Replace(itmMediaDatabaseItem.WebServiceId, "'", "''") & "' AND ISNULL(tblEpisodePersonal.nvcPath, '') <> ''"
                    rdrItems = MyMovies.Database.ExecuteReader(cmdTitle, True, True)
                    If rdrItems.Read Then
                        If rdrItems.IsDBNull(0) = False Then strLocation = rdrItems.GetString(0)
                        If rdrItems.IsDBNull(1) = False Then strSerieWebServiceId = rdrItems.GetValue(1).ToString

                        If strLocation <> "" Then
                            If File.Exists(strLocation) Then

                                WriteLog("MCML.RollingBackdrop.LoadFirst.Thread-" & Thread.CurrentThread.Name & " - Checking for backdrops for file '" & strLocation & "'", 255, "log.txt", True)

                                ' Episode images sit beside the media file: for D:\TV\Ep1.avi the
                                ' names are D:\TV\Ep1-backdrop.jpg and D:\TV\Ep1-backdrop1.jpg,
                                ' and both must exist.
                                If File.Exists(Path.GetDirectoryName(strLocation) & "\" & Path.GetFileNameWithoutExtension(strLocation) & "-backdrop.jpg") = True And File.Exists(Path.GetDirectoryName(strLocation) & "\" & Path.GetFileNameWithoutExtension(strLocation) & "-backdrop1.jpg") = True Then
                                    bolLocationBackdropFiles = True
                                End If
                                If File.Exists(Path.GetDirectoryName(strLocation) & "\" & Path.GetFileNameWithoutExtension(strLocation) & "-fanart.jpg") = True And File.Exists(Path.GetDirectoryName(strLocation) & "\" & Path.GetFileNameWithoutExtension(strLocation) & "-fanart1.jpg") = True Then
                                    bolLocationFanArtFiles = True
                                End If
                            End If
                        End If
                    End If
                    rdrItems.Close()
                    MyMovies.Database.CloseConn(conTitle, True)
                End If
            End If

            WriteLog("MCML.RollingBackdrop.LoadFirst.Thread-" & Thread.CurrentThread.Name & " - Enabling timer.", 255, "log.txt", True)

            ' Reached whenever rolling is allowed, even when no local files were found or the
            ' database did not open; LoadNext then uses cached downloads.
            tmrTimer.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Disabling first stops the timer from firing again while LoadNext runs on its own thread;
    ''' LoadNext re-enables it at its end.
    ''' </summary>
    Private Sub tmrTimer_Tick()

        WriteLog("MCML.RollingBackdrop.tmrTimer_Tick.Thread-" & Thread.CurrentThread.Name, 255, "log.txt", True)

        tmrTimer.Enabled = False
        Dim t As New Thread(AddressOf Me.LoadNext)
        t.Name = "LoadNext"
        t.Start()

    End Sub

    Private Sub LoadNext()

        WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - Enabling timer.", 255, "log.txt", True)

        Dim strBackdrop As String

        If itmMediaDatabaseItem.Type = "DiscTitle" Then

            ' In VB, And binds tighter than Or, so this reads: a single title (no child items)
            ' with a movie id or local images, or a box set with movie ids or local images.
            ' Otherwise the tick changes nothing and only re-enables the timer.
            If ((Not itmMediaDatabaseItem.MovieId = "") Or bolLocationBackdropFiles = True Or bolLocationFanArtFiles = True) And itmMediaDatabaseItem.intChildItems = 0 Or (itmMediaDatabaseItem.MovieIds.Count > 0 Or bolLocationBackdropFiles = True Or bolLocationFanArtFiles = True) And itmMediaDatabaseItem.intChildItems > 0 Then

                ' The counter starts at 1 and is raised before use, so the first tick shows number
                ' 2. Passing RollBackdropLimit (default 10) wraps it to 1 and also rewinds the
                ' box-set index.
                intRollBackdropNumber = intRollBackdropNumber + 1
                If intRollBackdropNumber > CInt(GetUserConfiguration("RollBackdropLimit", "MCML Interface", 10, Nothing)) Then
                    intRollBackdropNumber = 1
                    intBoxSetBackdropNumber = 1
                End If

                If itmMediaDatabaseItem.intChildItems > 0 Then

                    If bolLocationBackdropFiles = True Then

                        ' Built once, on the first box-set tick, ordered by round and then by
                        ' folder: first every backdrop.jpg, then every backdrop1.jpg, and so on up
                        ' to backdrop9.jpg, so the folders alternate.
                        If aryBoxSetBackdropFiles.Count = 0 Then

                            For r As Integer = 1 To 10
                                For Each s As String In aryLocationsBackdropFiles
                                    Dim backdrop As String = s & "\" & "backdrop" & ".jpg"
                                    If r > 1 Then
                                        backdrop = s & "\" & "backdrop" & r - 1 & ".jpg"
                                    End If
                                    If File.Exists(backdrop) Then
                                        aryBoxSetBackdropFiles.Add(backdrop)
                                    End If
                                Next
                            Next

                        End If

                        ' With the default limit of 10, the wrap above resets this index every
                        ' tenth tick, so only the first nine entries cycle; this check handles
                        ' lists shorter than that.
                        If intBoxSetBackdropNumber > aryBoxSetBackdropFiles.Count Then
                            WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - No more backdrops in list. Restarting.", 255, "log.txt", True)
                            intBoxSetBackdropNumber = 1

                        End If
                        Dim backdropFile As String

                        For r As Integer = intBoxSetBackdropNumber To aryBoxSetBackdropFiles.Count
                            backdropFile = aryBoxSetBackdropFiles(r - 1)
                            Dim backdropImage As New Microsoft.MediaCenter.UI.Image("file://" & backdropFile.Replace("\", "/"))
                            itmMediaDatabaseItem.Backdrop = backdropImage
                            Exit For
                        Next

                        intBoxSetBackdropNumber = intBoxSetBackdropNumber + 1

                    ElseIf bolLocationFanArtFiles = True Then

                        ' Built the same way as for backdrops, from fanart.jpg through
                        ' fanart9.jpg. The list is shared, but the flags do not change after
                        ' LoadFirst, so the same branch fills it and reads it on every tick.
                        If aryBoxSetBackdropFiles.Count = 0 Then

                            For r As Integer = 1 To 10
                                For Each s As String In aryLocationsFanArtFiles
                                    Dim backdrop As String = s & "\" & "fanart" & ".jpg"
                                    If r > 1 Then
                                        backdrop = s & "\" & "fanart" & r - 1 & ".jpg"
                                    End If
                                    If File.Exists(backdrop) Then
                                        aryBoxSetBackdropFiles.Add(backdrop)
                                    End If
                                Next
                            Next

                        End If

                        If intBoxSetBackdropNumber > aryBoxSetBackdropFiles.Count Then
                            WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - No more backdrops in list. Restarting.", 255, "log.txt", True)
                            intBoxSetBackdropNumber = 1

                        End If
                        Dim backdropFile As String

                        For r As Integer = intBoxSetBackdropNumber To aryBoxSetBackdropFiles.Count
                            backdropFile = aryBoxSetBackdropFiles(r - 1)
                            Dim backdropImage As New Microsoft.MediaCenter.UI.Image("file://" & backdropFile.Replace("\", "/"))
                            itmMediaDatabaseItem.Backdrop = backdropImage
                            Exit For
                        Next

                        intBoxSetBackdropNumber = intBoxSetBackdropNumber + 1
                    Else
                        ' Without local images the list pairs each movie id with the numbers 1 to
                        ' 10, grouped by number; e.g. ids A and B give A1, B1, A2, B2 and so on.
                        If aryBoxSetBackdrops.Count = 0 Then

                            For r As Integer = 1 To 10
                                For Each s As String In itmMediaDatabaseItem.MovieIds
                                    aryBoxSetBackdrops.Add(New BoxSetBackdrop(s, r))
                                Next
                            Next

                        End If

                        If intBoxSetBackdropNumber > aryBoxSetBackdrops.Count Then
                            WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - No more backdrops in list. Restarting.", 255, "log.txt", True)
                            intBoxSetBackdropNumber = 1

                        End If

                        Dim b As BoxSetBackdrop
                        Dim backdropFile As String

                        ' Scans forward from the current index for the first entry whose cached
                        ' file exists or can be downloaded, and skips missing ones within this
                        ' tick. Afterwards the index still advances by only one, whichever entry
                        ' was shown.
                        For r As Integer = intBoxSetBackdropNumber To aryBoxSetBackdrops.Count
                            b = aryBoxSetBackdrops(r - 1)

                            ' Cache naming: number 1 is <id>.jpg and higher numbers are
                            ' <id>-<n>.jpg, e.g. <id>-3.jpg.
                            backdropFile = Common.GetFilePath & "Backdrops\" & b.MovieId & ".jpg"
                            If b.Number > 1 Then
                                backdropFile = Common.GetFilePath & "Backdrops\" & b.MovieId & "-" & b.Number & ".jpg"
                            End If


                            ' A download is tried when the file is missing or UpdateTitleBackdrops
                            ' is 1, but not in OfflineMode; in every case the existence test below
                            ' decides the result.
                            If File.Exists(backdropFile) = False Or CInt(GetUserConfiguration("UpdateTitleBackdrops", "MCML Interface", 0, Nothing)) = 1 Then
                                If CInt(GetUserConfiguration("OfflineMode", "MCML Interface", 0, Nothing)) <> 1 Then
                                    Dim nocover As Boolean = False
                                    MyMovies.Common.CacheBackdropByMovieId(b.MovieId, b.Number, True, nocover)
                                End If
                            End If

                            If File.Exists(backdropFile) Then
                                WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - Backdrops number " & b.Number & " for movie id '" & b.MovieId & "' exists", 255, "log.txt", True)
                                Dim backdropImage As New Microsoft.MediaCenter.UI.Image("file://" & backdropFile.Replace("\", "/"))
                                itmMediaDatabaseItem.Backdrop = backdropImage
                                Exit For
                            Else
                                WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - Backdrop number " & b.Number & " for movie id '" & b.MovieId & "' does not exist.", 255, "log.txt", True)
                            End If
                        Next

                        intBoxSetBackdropNumber = intBoxSetBackdropNumber + 1

                    End If
                Else

                    ' For a single title, local images use the counter minus one (number 3 gives
                    ' backdrop2.jpg), while cached downloads use it as is (number 3 gives
                    ' <id>-3.jpg).
                    If bolLocationBackdropFiles = True Then
                        strBackdrop = strLocation & "\" & "backdrop" & ".jpg"
                        If intRollBackdropNumber > 1 Then
                            strBackdrop = strLocation & "\" & "backdrop" & intRollBackdropNumber - 1 & ".jpg"
                        End If
                    ElseIf bolLocationFanArtFiles = True Then
                        strBackdrop = strLocation & "\" & "fanart" & ".jpg"
                        If intRollBackdropNumber > 1 Then
                            strBackdrop = strLocation & "\" & "fanart" & intRollBackdropNumber - 1 & ".jpg"
                        End If
                    Else

                        strBackdrop = Common.GetFilePath & "Backdrops\" & itmMediaDatabaseItem.MovieId & ".jpg"
                        If intRollBackdropNumber > 1 Then
                            strBackdrop = Common.GetFilePath & "Backdrops\" & itmMediaDatabaseItem.MovieId & "-" & intRollBackdropNumber & ".jpg"
                        End If


                        If File.Exists(strBackdrop) = False Or CInt(GetUserConfiguration("UpdateTitleBackdrops", "MCML Interface", 0, Nothing)) = 1 Then
                            If CInt(GetUserConfiguration("OfflineMode", "MCML Interface", 0, Nothing)) <> 1 Then
                                Dim nocover As Boolean = False
                                MyMovies.Common.CacheBackdropByMovieId(itmMediaDatabaseItem.MovieId, intRollBackdropNumber, True, nocover)
                            End If
                        End If

                    End If

                    ' A missing file leaves the current backdrop in place and sets the counter to
                    ' 0, so the next tick raises it to 1 and starts again with the unnumbered
                    ' image. E.g. with backdrop.jpg to backdrop2.jpg present, ticks show numbers 2
                    ' and 3, then 4 misses, then 1, 2 and on.
                    If File.Exists(strBackdrop) Then
                        WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - Backdrops number " & intRollBackdropNumber & " for movie id '" & itmMediaDatabaseItem.MovieId & "' exists", 255, "log.txt", True)
                        Dim backdropImage As New Microsoft.MediaCenter.UI.Image("file://" & strBackdrop.Replace("\", "/"))
                        itmMediaDatabaseItem.Backdrop = backdropImage
                    Else
                        WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - Backdrop number " & intRollBackdropNumber & " for movie id '" & itmMediaDatabaseItem.MovieId & "' does not exist. Restarting.", 255, "log.txt", True)
                        intRollBackdropNumber = 0
                    End If

                End If

            End If
        ElseIf itmMediaDatabaseItem.Type = "TVEpisode" Then
            ' Episodes have no box-set index; the counter follows the same rules as for single
            ' titles: it starts at 2, wraps past the limit and resets on a miss.
            intRollBackdropNumber = intRollBackdropNumber + 1

            If intRollBackdropNumber > CInt(GetUserConfiguration("RollBackdropLimit", "MCML Interface", 10, Nothing)) Then
                intRollBackdropNumber = 1
            End If

            If bolLocationBackdropFiles = True Then
                ' Local episode images use the media file's base name with the same minus-one
                ' numbering, e.g. number 2 gives <name>-backdrop1.jpg.
                strBackdrop = Path.GetDirectoryName(strLocation) & "\" & Path.GetFileNameWithoutExtension(strLocation) & "-backdrop.jpg"
                If intRollBackdropNumber > 1 Then
                    strBackdrop = Path.GetDirectoryName(strLocation) & "\" & Path.GetFileNameWithoutExtension(strLocation) & "-backdrop" & intRollBackdropNumber - 1 & ".jpg"
                End If
            ElseIf bolLocationFanArtFiles = True Then
                strBackdrop = Path.GetDirectoryName(strLocation) & "\" & Path.GetFileNameWithoutExtension(strLocation) & "-fanart.jpg"
                If intRollBackdropNumber > 1 Then
                    strBackdrop = Path.GetDirectoryName(strLocation) & "\" & Path.GetFileNameWithoutExtension(strLocation) & "-fanart" & intRollBackdropNumber - 1 & ".jpg"
                End If
            Else
                ' Cached series images are keyed by the serie guid from LoadFirst: <guid>.jpg for
                ' number 1 and <guid>-<n>.jpg above that.
                strBackdrop = Common.GetFilePath & "TVBackdrops\" & strSerieWebServiceId & ".jpg"
                If intRollBackdropNumber > 1 Then
                    strBackdrop = Common.GetFilePath & "TVBackdrops\" & strSerieWebServiceId & "-" & intRollBackdropNumber & ".jpg"
                End If

                If File.Exists(strBackdrop) = False Or CInt(GetUserConfiguration("UpdateTitleBackdrops", "MCML Interface", 0, Nothing)) = 1 Then
                    If CInt(GetUserConfiguration("OfflineMode", "MCML Interface", 0, Nothing)) <> 1 Then
                        Dim nocover As Boolean = False
                        MyMovies.Common.CacheBackdropBySerieId(strSerieWebServiceId, intRollBackdropNumber, True, nocover)
                    End If
                End If
            End If

            If File.Exists(strBackdrop) Then
                WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - Backdrops number " & intRollBackdropNumber & " for episode id '" & itmMediaDatabaseItem.WebServiceId & "' exists", 255, "log.txt", True)
                Dim backdropImage As New Microsoft.MediaCenter.UI.Image("file://" & strBackdrop.Replace("\", "/"))
                itmMediaDatabaseItem.Backdrop = backdropImage
            Else
                WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - Backdrop number " & intRollBackdropNumber & " for episode id '" & itmMediaDatabaseItem.WebServiceId & "' does not exist. Restarting.", 255, "log.txt", True)
                intRollBackdropNumber = 0
            End If

        End If

        WriteLog("MCML.RollingBackdrop.LoadNext.Thread-" & Thread.CurrentThread.Name & " - Re-enabling timer.", 255, "log.txt", True)

        ' Paired with the disable in tmrTimer_Tick, so the next tick can come only after this load
        ' has finished.
        tmrTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' Builds the same list as the inline box-set code: one BoxSetBackdrop entry for each movie id
    ''' and each number from 1 to 10, grouped by number. An empty input gives an empty list.
    ''' </summary>
    Private Function GetBoxSetBackdropList(ByVal MovieIds As ArrayList) As ArrayList

        WriteLog("MCML.RollingBackdrop.GetBoxSetBackdrops", 255, "log.txt", True)

        Dim aryLocal As New ArrayList
        Dim movieid As String

        For r As Integer = 1 To 10
            For Each movieid In MovieIds
                aryLocal.Add(New BoxSetBackdrop(movieid, r))
            Next
        Next

        Return aryLocal
    End Function

End Class
