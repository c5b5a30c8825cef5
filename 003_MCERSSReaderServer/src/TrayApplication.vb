' A tray icon and its menu are set up, the configuration is loaded, and the message loop runs with
' no main form. Every 15 minutes the main timer arms a 30-second delay timer, which turns itself
' off and runs an update. UpdateDisplay lets only one update run at a time. A request that arrives
' during a run is stored in mbShowing and replayed by a one-second retry timer once mbRunning
' clears. Each update shows a progress form, loads the feed list, merges fresh items into each due
' feed's statistics, ages and trims them, and saves the list.
Imports System.Timers

Friend Module TrayApplication
    <STAThread()> Public Sub Main()

        moContextMenu = New ContextMenu()
        With moContextMenu
            .MenuItems.Add(0, New MenuItem("Show", New EventHandler(AddressOf ShowSettings)))
            .MenuItems.Add(1, New MenuItem("-"))
            .MenuItems.Add(2, New MenuItem("About MCERS RSS Reader...", _
                New EventHandler(AddressOf ShowStatus)))
            .MenuItems.Add(3, New MenuItem("-"))
            .MenuItems.Add(4, New MenuItem("Exit", New EventHandler(AddressOf ExitApplication)))
        End With

        Dim oResources As AppResources = New AppResources
        moTrayIcon = New NotifyIcon
        With moTrayIcon
            .Text = "MCERS RSS Reader"
            .Visible = True
            .Icon = oResources.Icon
            .ContextMenu = moContextMenu
        End With

        Config.Load()

        ' 15 * 60 * 1000 = 900000 ms; each tick only arms the delay timer, so the actual update
        ' starts 30 seconds later.
        moTimer = New Timers.Timer(15 * 60 * 1000)

        AddHandler moTimer.Elapsed, AddressOf OnMainTimerElapsed
        moTimer.Enabled = True
        moTimerDelay = New Timers.Timer(30 * 1000)
        AddHandler moTimerDelay.Elapsed, AddressOf OnDelayTimerElapsed
        moTimerDelay.Enabled = False
        ' The retry timer polls once a second until the running update has cleared mbRunning, then
        ' replays the deferred request and stops.
        moTimerRetry = New Timers.Timer(1000)
        AddHandler moTimerRetry.Elapsed, AddressOf OnRetryTimerElapsed
        moTimerRetry.Enabled = False

        ' One update runs at startup, before the message loop, and it only reads feeds that are
        ' already due.
        UpdateDisplay(False)

        'Start the application
        Application.Run()
    End Sub
    Friend Sub OnMainTimerElapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        moTimerDelay.Enabled = True
    End Sub
    Friend Sub OnDelayTimerElapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        moTimerDelay.Enabled = False
        UpdateDisplay(False)
    End Sub
    Friend Sub OnRetryTimerElapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        If Not mbRunning Then
            moTimerRetry.Enabled = False
            UpdateDisplay(mbShowing)
        End If
    End Sub
    Private WithEvents moTimer As Timers.Timer
    Private WithEvents moTimerRetry As Timers.Timer
    Private WithEvents moTimerDelay As Timers.Timer
    Private mbRunning As Boolean = False
    Private WithEvents moTrayIcon As NotifyIcon
    Private moContextMenu As ContextMenu
    Private mbShowing As Boolean = False
    Private moFormUpdate As ReaderForm = New ReaderForm
    Friend Config As AppConfig = New AppConfig

    ''' <summary>
    ''' bShow True reads every feed regardless of its TTL. mbRunning is cleared in Finally, so an
    ''' exception cannot block later updates.
    ''' </summary>
    Private Sub UpdateDisplay(ByVal bShow As Boolean)
        Dim oList As FeedManager = New FeedManager
        If Not mbRunning Then
            mbRunning = True
            ' Whatever fails below, the state is cleared, so the next update runs.
            Try
                SetThreadExecutionState(ContinuousFlag Or DisplayRequiredFlag Or SystemRequiredFlag)
                Dim oRect As Rectangle
                moFormUpdate = New ReaderForm
                oRect = Screen.GetWorkingArea(moFormUpdate)
                ' The form is placed at the bottom-right of the working area. For example, with a
                ' working area 1920 wide and a form 300 wide, X is 1620.
                oRect.X = oRect.Width - moFormUpdate.Width
                oRect.Y = oRect.Height - moFormUpdate.Height
                moFormUpdate.SetBounds(oRect.X, oRect.Y, moFormUpdate.Width, moFormUpdate.Height)
                moFormUpdate.Show()
                Dim strFile As String = GetDataDirectory()
                ' LoadFeeds is tried up to three times, and items are processed only after the
                ' first success. Saving is then tried up to three times and stops at the first
                ' success.
                For iLoop As Integer = 1 To 3
                    If oList.LoadFeeds(strFile) Then
                        ProcessItems(oList, bShow)
                        For iSave As Integer = 1 To 3
                            If oList.SaveFeedList() Then Exit For
                        Next
                        Exit For
                    End If
                Next
            Finally
                'Hide and dispose the current RSS form!
                moFormUpdate.Hide()
                moFormUpdate.Dispose()
                moFormUpdate = Nothing
                SetThreadExecutionState(ContinuousFlag)
                mbRunning = False
            End Try
        Else
            ' Only the latest deferred request's bShow survives, because a later request
            ' overwrites it.
            mbShowing = bShow
            moTimerRetry.Enabled = True
        End If
    End Sub
    Private Sub ProcessItems(ByRef oList As FeedManager, ByVal bShow As Boolean)
        Dim lngCount As Long = oList.Count()
        Dim dtNow As Date
        Dim dtSpan As TimeSpan
        Dim oEntry As FeedEntry
        Dim oReport As ReportData
        Dim oNode As ReportNode
        Dim oExisting As ReportNode
        Dim dtCutoff As Date

        For lngIdx As Long = 1 To lngCount
            oEntry = oList.GetFeed(lngIdx)
            dtNow = DateTime.Now
            dtSpan = dtNow.Subtract(oEntry.StartDate)
            ' A feed is due when the minutes since its StartDate reach MsgTTL. For example, with
            ' StartDate 10:00, MsgTTL 60 and now 10:45, 45 < 60, so the feed is skipped unless
            ' bShow.
            If dtSpan.TotalMinutes >= oEntry.MsgTTL Or bShow Then
                moFormUpdate.FeedLabel.Text = oEntry.Title
                moFormUpdate.lblItem.Text = ""
                ' The form is repainted with the new labels before the blocking download starts.
                Application.DoEvents()
                oReport = DocumentHelper.LoadReport(oEntry.Url)
                If Not IsNothing(oReport) Then
                    ' Items are walked from last to first, so new nodes reach Statistics in
                    ' reverse report order. A key already stored calls MergeFrom with the stored
                    ' node instead of adding.
                    For lngItem As Long = oReport.ItemCount() To 1 Step -1
                        oNode = oReport.GetItem(lngItem)
                        moFormUpdate.lblItem.Text = oNode.Title
                        Application.DoEvents()
                        oExisting = oEntry.Statistics.FindByKey(oNode.Key)
                        If Not IsNothing(oExisting) Then
                            oNode.MergeFrom(oExisting)
                        Else
                            oEntry.Statistics.Add(oNode)
                        End If
                    Next
                    ' StartDate advances only when the feed parsed, so a failed fetch leaves the
                    ' feed due on the next tick.
                    oEntry.StartDate = dtNow
                End If
                ' Sorting, aging and trimming run even when the fetch failed. For example, with
                ' MsgLifeTime 7 on the 20th, the cutoff is the 13th, and at most MaxItems are
                ' kept.
                oEntry.Statistics.Sort()
                dtCutoff = dtNow.AddDays(-oEntry.MsgLifeTime)
                oEntry.Statistics.RemoveBefore(dtCutoff)
                oEntry.Statistics.TrimTo(CInt(oEntry.MaxItems))
            End If
        Next
        moFormUpdate.FeedLabel.Text = ""
        moFormUpdate.lblItem.Text = ""
        Application.DoEvents()
    End Sub
    Friend Sub ShowStatus(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateDisplay(True)
    End Sub
    Friend Sub ShowSettings(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oSettings As New MainForm
        ' Yes from the settings dialog runs an update, Abort quits, and any other result does
        ' nothing.
        Select Case oSettings.ShowDialog()
            Case DialogResult.Yes
                UpdateDisplay(False)
            Case DialogResult.Abort
                ExitApplication(sender, e)
        End Select
    End Sub
    Friend Sub OnTrayDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles moTrayIcon.DoubleClick
        ShowSettings(sender, e)
    End Sub
    Friend Sub ExitApplication(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The main timer, tray icon and menu are disposed, which takes the icon off the tray,
        ' before End stops the process.
        If Not moTimer Is Nothing Then
            moTimer.Enabled = False
            moTimer.Close()
            moTimer.Dispose()
            moTimer = Nothing
        End If
        If Not moTrayIcon Is Nothing Then
            moTrayIcon.Dispose()
            moTrayIcon = Nothing
        End If
        If Not moContextMenu Is Nothing Then
            moContextMenu.Dispose()
            moContextMenu = Nothing
        End If
        End
    End Sub
End Module
