Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ExitMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents SettingsMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileClose As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents FeedsMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents FeedRemoveMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents SaveMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeedEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeedClear As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeedAdd As System.Windows.Forms.MenuItem
    Friend WithEvents cmdSeparator2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents cmdClear As System.Windows.Forms.ToolBarButton
    Friend WithEvents colItemCount As System.Windows.Forms.ColumnHeader
    Friend WithEvents RefreshMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents cmdSeparator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents SaveButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents FeedColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents FeedsListView As System.Windows.Forms.ListView
    Friend WithEvents cmdRemove As System.Windows.Forms.ToolBarButton
    Friend WithEvents cmdEdit As System.Windows.Forms.ToolBarButton
    Friend WithEvents cmdAdd As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolbarImages As System.Windows.Forms.ImageList
    Friend WithEvents MainToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainForm))
        Me.MainToolBar = New System.Windows.Forms.ToolBar
        Me.SaveButton = New System.Windows.Forms.ToolBarButton
        Me.cmdSeparator1 = New System.Windows.Forms.ToolBarButton
        Me.cmdAdd = New System.Windows.Forms.ToolBarButton
        Me.cmdEdit = New System.Windows.Forms.ToolBarButton
        Me.cmdRemove = New System.Windows.Forms.ToolBarButton
        Me.cmdSeparator2 = New System.Windows.Forms.ToolBarButton
        Me.cmdClear = New System.Windows.Forms.ToolBarButton
        Me.ToolbarImages = New System.Windows.Forms.ImageList(Me.components)
        Me.FeedsListView = New System.Windows.Forms.ListView
        Me.FeedColumn = New System.Windows.Forms.ColumnHeader
        Me.colItemCount = New System.Windows.Forms.ColumnHeader
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.SaveMenuItem = New System.Windows.Forms.MenuItem
        Me.mnuFileClose = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.SettingsMenuItem = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.ExitMenuItem = New System.Windows.Forms.MenuItem
        Me.RefreshMenuItem = New System.Windows.Forms.MenuItem
        Me.mnuFeedAdd = New System.Windows.Forms.MenuItem
        Me.mnuFeedEdit = New System.Windows.Forms.MenuItem
        Me.FeedRemoveMenuItem = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuFeedClear = New System.Windows.Forms.MenuItem
        Me.FeedsMenuItem = New System.Windows.Forms.MenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'MainToolBar
        '
        Me.MainToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.MainToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.SaveButton, Me.cmdSeparator1, Me.cmdAdd, Me.cmdEdit, Me.cmdRemove, Me.cmdSeparator2, Me.cmdClear})
        Me.MainToolBar.ButtonSize = New System.Drawing.Size(16, 16)
        Me.MainToolBar.DropDownArrows = True
        Me.MainToolBar.ImageList = Me.ToolbarImages
        Me.MainToolBar.Name = "MainToolBar"
        Me.MainToolBar.ShowToolTips = True
        Me.MainToolBar.Size = New System.Drawing.Size(384, 25)
        Me.MainToolBar.TabIndex = 1
        '
        'SaveButton
        '
        Me.SaveButton.ImageIndex = 3
        Me.SaveButton.Tag = "save"
        Me.SaveButton.ToolTipText = ""
        '
        'cmdSeparator1
        '
        Me.cmdSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'cmdAdd
        '
        Me.cmdAdd.ImageIndex = 0
        Me.cmdAdd.Tag = "add"
        Me.cmdAdd.ToolTipText = ""
        '
        'cmdEdit
        '
        Me.cmdEdit.ImageIndex = 1
        Me.cmdEdit.Tag = "edit"
        Me.cmdEdit.ToolTipText = "Edit the selected feed"
        '
        'cmdRemove
        '
        Me.cmdRemove.ImageIndex = 2
        Me.cmdRemove.Tag = "remove"
        Me.cmdRemove.ToolTipText = "Remove the selected feed"
        '
        'cmdSeparator2
        '
        Me.cmdSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'cmdClear
        '
        Me.cmdClear.ImageIndex = 4
        Me.cmdClear.Tag = "clear"
        Me.cmdClear.ToolTipText = "Clear the selected feed"
        '
        'ToolbarImages
        '
        Me.ToolbarImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.ToolbarImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.ToolbarImages.ImageStream = CType(resources.GetObject("imlToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolbarImages.TransparentColor = System.Drawing.Color.Fuchsia
        '
        'FeedsListView
        '
        Me.FeedsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FeedColumn, Me.colItemCount})
        Me.FeedsListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FeedsListView.FullRowSelect = True
        Me.FeedsListView.Location = New System.Drawing.Point(0, 25)
        Me.FeedsListView.Name = "FeedsListView"
        Me.FeedsListView.Size = New System.Drawing.Size(384, 285)
        Me.FeedsListView.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.FeedsListView.TabIndex = 0
        Me.FeedsListView.View = System.Windows.Forms.View.Details
        '
        'FeedColumn
        '
        Me.FeedColumn.Text = "Feed"
        Me.FeedColumn.Width = 260
        '
        'colItemCount
        '
        Me.colItemCount.Text = "Articles"
        Me.colItemCount.Width = 120
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.RefreshMenuItem, Me.FeedsMenuItem})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SaveMenuItem, Me.mnuFileClose, Me.MenuItem4, Me.SettingsMenuItem, Me.MenuItem9, Me.ExitMenuItem})
        Me.MenuItem1.Text = ""
        '
        'SaveMenuItem
        '
        Me.SaveMenuItem.Index = 0
        Me.SaveMenuItem.Text = ""
        '
        'mnuFileClose
        '
        Me.mnuFileClose.Index = 1
        Me.mnuFileClose.Text = ""
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 2
        Me.MenuItem4.Text = ""
        '
        'SettingsMenuItem
        '
        Me.SettingsMenuItem.Index = 3
        Me.SettingsMenuItem.Text = ""
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 4
        Me.MenuItem9.Text = ""
        '
        'ExitMenuItem
        '
        Me.ExitMenuItem.Index = 5
        Me.ExitMenuItem.Text = ""
        '
        'RefreshMenuItem
        '
        Me.RefreshMenuItem.Index = 1
        Me.RefreshMenuItem.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFeedAdd, Me.mnuFeedEdit, Me.FeedRemoveMenuItem, Me.MenuItem3, Me.mnuFeedClear})
        Me.RefreshMenuItem.Text = ""
        '
        'mnuFeedAdd
        '
        Me.mnuFeedAdd.Index = 0
        Me.mnuFeedAdd.Text = ""
        '
        'mnuFeedEdit
        '
        Me.mnuFeedEdit.Index = 1
        Me.mnuFeedEdit.Text = ""
        '
        'FeedRemoveMenuItem
        '
        Me.FeedRemoveMenuItem.Index = 2
        Me.FeedRemoveMenuItem.Text = ""
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 3
        Me.MenuItem3.Text = ""
        '
        'mnuFeedClear
        '
        Me.mnuFeedClear.Index = 4
        Me.mnuFeedClear.Text = ""
        '
        'FeedsMenuItem
        '
        Me.FeedsMenuItem.Index = 2
        Me.FeedsMenuItem.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpAbout})
        Me.FeedsMenuItem.Text = ""
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Index = 0
        Me.mnuHelpAbout.Text = ""
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(384, 310)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.FeedsListView, Me.MainToolBar})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MainForm"
        Me.ResumeLayout(False)

    End Sub

End Class
