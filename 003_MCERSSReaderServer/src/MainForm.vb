' Shows the feeds that a FeedManager loads from the data directory and lets the user add, edit,
' remove or reset them through dialogs, menus or toolbar buttons. Each list row's Tag holds its
' feed's Url, which is the key passed to FindFeed and RemoveFeed. Every change sets _isModified,
' and only a save clears it. On closing, the form reports Abort when Exit was chosen, Yes if a
' save happened, and No otherwise.
Option Compare Text

Public Class MainForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Holds the feed list. List rows are matched to it by position at load and by Url afterwards.
    ''' </summary>
    Private _manager As New FeedManager
    Private _isModified As Boolean = False
    ''' <summary>
    ''' Becomes true after the first real save and never goes back; Closing turns it into
    ''' DialogResult.Yes.
    ''' </summary>
    Private _mustQuit As Boolean = False

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Reset here so that Closing can tell whether Exit has set Abort.
        DialogResult = DialogResult.None

        'Charge les flux existants
        Dim feed As FeedEntry
        With _manager
            .LoadFeeds(SystemHelper.GetDataDirectory())
            ' GetFeed is indexed from 1 to Count; with no feeds the loop does not run.
            For i As Integer = 1 To .Count()
                feed = .GetFeed(i)
                Dim item As ListViewItem = Me.FeedsListView.Items.Add(feed.Title)
                item.SubItems.Add(CStr(feed.Statistics.ItemCount()))
                item.Tag = feed.Url
            Next

        End With

    End Sub

    Private Sub MainForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If (Me._isModified) Then
            ' Any answer other than Yes cancels the close and leaves DialogResult untouched.
            If (MsgBox("Some changes to the feeds list were not saved. Quit anyway?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes) Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' Exit sets Abort before hiding, and that value is kept; otherwise the result records
        ' whether anything was saved.
        If (Me.DialogResult <> DialogResult.Abort) Then
            If (_mustQuit = True) Then
                Me.DialogResult = DialogResult.Yes
            Else
                Me.DialogResult = DialogResult.No
            End If
        End If

    End Sub

    Private Sub MainToolBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles MainToolBar.ButtonClick

        Dim tag As Object = e.Button.Tag

        ' Under Option Compare Text these string cases match without regard to case; a tag that
        ' matches no case does nothing.
        Select Case tag
            Case "save" : Me.SaveMenuItem_Click(sender, e)
            Case "add" : Me.mnuFeedAdd_Click(sender, e)
            Case "edit" : Me.mnuFeedEdit_Click(sender, e)
            Case "remove" : Me.FeedRemoveMenuItem_Click(sender, e)
            Case "clear" : Me.mnuFeedClear_Click(sender, e)
        End Select

    End Sub

    Private Sub SaveMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveMenuItem.Click
        ' Saving with no pending changes does nothing, so _mustQuit is only set once real changes
        ' are written.
        If (Me._isModified = True) Then
            Me._manager.SaveFeedList()
            ' The manager is re-initialized from the data directory right after the list is saved.
            Me._manager.Initialize(SystemHelper.GetDataDirectory())
            Me._isModified = False
            Me._mustQuit = True
        End If
    End Sub

    Private Sub mnuFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileClose.Click
        ' Hide does not raise Closing, so DialogResult stays as it is.
        Me.Hide()
    End Sub

    Private Sub SettingsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsMenuItem.Click
        Dim frm As New SettingsDialog()
        frm.ShowDialog()
    End Sub

    Private Sub ExitMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitMenuItem.Click
        Me.DialogResult = DialogResult.Abort
        Me.Hide()
    End Sub

    Private Sub mnuFeedAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFeedAdd.Click

        Dim frm As New FeedEditDialog()

        With frm
            If (.ShowDialog(Me) = DialogResult.OK) Then

                Dim feed As New FeedEntry()

                feed.Title = .Title
                feed.Url = .Url
                feed.MsgType = .MsgType
                feed.MsgTTL = .MsgTTL
                feed.MsgLifeTime = .MsgLifeTime
                ' The start date is set one day back: a feed added at 10:00 gets 10:00 of the
                ' previous day.
                feed.StartDate = DateTime.Now.AddDays(-1)

                Me._manager.AddFeed(feed)
                Dim item As ListViewItem = Me.FeedsListView.Items.Add(feed.Title)
                ' A new feed shows an item count of 0.
                item.SubItems.Add("0")
                item.Tag = feed.Url

                Me._isModified = True

            End If
        End With

    End Sub

    Private Sub FeedRemoveMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FeedRemoveMenuItem.Click

        If (Me.FeedsListView.SelectedItems.Count > 0) Then

            Dim selectedItem As ListViewItem

            ' Each selected feed is removed from the manager by its Url, and then its row is
            ' removed from the list.
            For Each selectedItem In Me.FeedsListView.SelectedItems
                Me._manager.RemoveFeed(selectedItem.Tag)
                selectedItem.Remove()
            Next

            Me._isModified = True

        Else
            Beep()
        End If

    End Sub

    Private Sub mnuFeedEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFeedEdit.Click

        Dim feed As FeedEntry
        Dim frm As New FeedEditDialog()

        ' Editing needs exactly one selected row; zero or several rows only beep. A double-click
        ' also comes here.
        If (Me.FeedsListView.SelectedItems.Count = 1) Then

            Dim sourceItem As ListViewItem = Me.FeedsListView.SelectedItems(0)

            ' The FeedEntry found by Url is changed in place when the dialog returns OK.
            feed = Me._manager.FindFeed(sourceItem.Tag)

            With frm

                .Title = feed.Title
                .Url = feed.Url
                .MsgType = feed.MsgType
                .MsgTTL = feed.MsgTTL
                .MsgLifeTime = feed.MsgLifeTime

                If (.ShowDialog(Me) = DialogResult.OK) Then
                    feed.Title = .Title
                    feed.Url = .Url
                    feed.MsgType = .MsgType
                    feed.MsgTTL = .MsgTTL
                    feed.MsgLifeTime = .MsgLifeTime
                    ' Like Clear, an edit moves StartDate a day back and shows the count as "0",
                    ' but Statistics is left as it is.
                    feed.StartDate = DateTime.Now.AddDays(-1)

                    sourceItem.Text = feed.Title
                    sourceItem.SubItems(1).Text = "0"
                    ' The Tag is refreshed so that later lookups use the edited Url.
                    sourceItem.Tag = feed.Url

                    Me._isModified = True

                End If
            End With

        Else
            Beep()
        End If

    End Sub

    Private Sub FeedsListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FeedsListView.DoubleClick

        Me.mnuFeedEdit_Click(sender, e)

    End Sub

    Private Sub mnuFeedClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFeedClear.Click

        If (Me.FeedsListView.SelectedItems.Count > 0) Then

            Dim selectedItem As ListViewItem
            Dim feed As FeedEntry

            For Each selectedItem In Me.FeedsListView.SelectedItems
                feed = Me._manager.FindFeed(selectedItem.Tag)
                feed.StartDate = DateTime.Now.AddDays(-1)
                ' Clear replaces Statistics with a new ReportData and blanks the count column
                ' rather than showing "0".
                feed.Statistics = New ReportData()
                selectedItem.SubItems(1).Text = ""
            Next

            Me._isModified = True

        Else
            Beep()
        End If

    End Sub

    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click

        Dim wndAbout As New AboutDialog()
        ' Shown modally, with no owner form passed.
        wndAbout.ShowDialog()

    End Sub
End Class
