Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AddMovie))
        Me.OpenCoverFile = New System.Windows.Forms.OpenFileDialog
        Me.SelectVideoFolder = New System.Windows.Forms.FolderBrowserDialog
        Me.lblSearch = New System.Windows.Forms.Label
        Me.btnSearch = New System.Windows.Forms.Button
        Me.lstResults = New System.Windows.Forms.ListBox
        Me.btnAddTitle = New System.Windows.Forms.Button
        Me.lblLocalTitle = New System.Windows.Forms.Label
        Me.lblOriginalTitle = New System.Windows.Forms.Label
        Me.lblProductionYear = New System.Windows.Forms.Label
        Me.lblDVDRelease = New System.Windows.Forms.Label
        Me.lblGenre = New System.Windows.Forms.Label
        Me.lblRating = New System.Windows.Forms.Label
        Me.btnSelectCover = New System.Windows.Forms.Button
        Me.picCover = New System.Windows.Forms.PictureBox
        Me.rbtOnline = New System.Windows.Forms.RadioButton
        Me.rbtOffline = New System.Windows.Forms.RadioButton
        Me.txtLocalTitle = New System.Windows.Forms.TextBox
        Me.txtOriginalTitle = New System.Windows.Forms.TextBox
        Me.txtProductionYear = New System.Windows.Forms.TextBox
        Me.txtDVDRelease = New System.Windows.Forms.TextBox
        Me.txtRating = New System.Windows.Forms.TextBox
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.txtRuntime = New System.Windows.Forms.TextBox
        Me.lblRuntime = New System.Windows.Forms.Label
        Me.txtDirector = New System.Windows.Forms.TextBox
        Me.lblDirector = New System.Windows.Forms.Label
        Me.lstActors = New System.Windows.Forms.ListBox
        Me.lblActors = New System.Windows.Forms.Label
        Me.txtActor = New System.Windows.Forms.TextBox
        Me.btnAddEditActor = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.cmbProvider = New System.Windows.Forms.ComboBox
        Me.picActor = New System.Windows.Forms.PictureBox
        Me.txtSearch = New System.Windows.Forms.TextBox
        Me.lblEdit = New System.Windows.Forms.Label
        Me.cmbMovies = New System.Windows.Forms.ComboBox
        Me.btnDeleteTitle = New System.Windows.Forms.Button
        Me.btnCancelEdit = New System.Windows.Forms.Button
        Me.txtTagLine = New System.Windows.Forms.TextBox
        Me.lblTagLine = New System.Windows.Forms.Label
        Me.chkWatched = New System.Windows.Forms.CheckBox
        Me.txtTrailerUrl = New System.Windows.Forms.TextBox
        Me.lblTrailerUrl = New System.Windows.Forms.Label
        Me.lblMPAARating = New System.Windows.Forms.Label
        Me.cmbMPAARating = New System.Windows.Forms.ComboBox
        Me.txtMPAARatingCause = New System.Windows.Forms.TextBox
        Me.lblMPAARatingCause = New System.Windows.Forms.Label
        Me.SelectImportFile = New System.Windows.Forms.OpenFileDialog
        Me.SelectImportFolder = New System.Windows.Forms.FolderBrowserDialog
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mitFile = New System.Windows.Forms.MenuItem
        Me.mitDatabase = New System.Windows.Forms.MenuItem
        Me.mitDatabaseOpen = New System.Windows.Forms.MenuItem
        Me.mitImport = New System.Windows.Forms.MenuItem
        Me.mitDVDProfiler = New System.Windows.Forms.MenuItem
        Me.mitOnlineTitles = New System.Windows.Forms.MenuItem
        Me.mitAllFolders = New System.Windows.Forms.MenuItem
        Me.mitNewFolders = New System.Windows.Forms.MenuItem
        Me.mitOfflineTitles = New System.Windows.Forms.MenuItem
        Me.mitTextFile = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mitExit = New System.Windows.Forms.MenuItem
        Me.mitSupport = New System.Windows.Forms.MenuItem
        Me.mitForum = New System.Windows.Forms.MenuItem
        Me.mitUpdates = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.mitAbout = New System.Windows.Forms.MenuItem
        Me.btnImportCover = New System.Windows.Forms.Button
        Me.OpenDatabaseFile = New System.Windows.Forms.OpenFileDialog
        Me.txtGenre = New System.Windows.Forms.TextBox
        Me.lblDateFormat = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'OpenCoverFile
        '
        Me.OpenCoverFile.Filter = "JPEG Image|*.jpg|GIF Image|*.gif"
        Me.OpenCoverFile.Title = "Choose cover image"
        '
        'SelectVideoFolder
        '
        Me.SelectVideoFolder.Description = "Select folder where DVD is stored"
        '
        'lblSearch
        '
        Me.lblSearch.BackColor = System.Drawing.Color.Transparent
        Me.lblSearch.ForeColor = System.Drawing.Color.Black
        Me.lblSearch.Location = New System.Drawing.Point(8, 8)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Size = New System.Drawing.Size(752, 16)
        Me.lblSearch.TabIndex = 47
        Me.lblSearch.Text = "Search for title: (Loading data is prohibited accorting to rules of the respectiv" & _
            "e websites, and usage is at your own responsibility - not the authors)"
        '
        'btnSearch
        '
        Me.btnSearch.BackColor = System.Drawing.Color.White
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSearch.ForeColor = System.Drawing.Color.Navy
        Me.btnSearch.Location = New System.Drawing.Point(390, 24)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.TabIndex = 48
        Me.btnSearch.Text = "Search"
        '
        'lstResults
        '
        Me.lstResults.Location = New System.Drawing.Point(8, 88)
        Me.lstResults.Name = "lstResults"
        Me.lstResults.Size = New System.Drawing.Size(456, 43)
        Me.lstResults.TabIndex = 49
        '
        'btnAddTitle
        '
        Me.btnAddTitle.BackColor = System.Drawing.Color.White
        Me.btnAddTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddTitle.ForeColor = System.Drawing.Color.Navy
        Me.btnAddTitle.Location = New System.Drawing.Point(8, 488)
        Me.btnAddTitle.Name = "btnAddTitle"
        Me.btnAddTitle.Size = New System.Drawing.Size(96, 23)
        Me.btnAddTitle.TabIndex = 50
        Me.btnAddTitle.Text = "Add Title"
        '
        'lblLocalTitle
        '
        Me.lblLocalTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblLocalTitle.ForeColor = System.Drawing.Color.Black
        Me.lblLocalTitle.Location = New System.Drawing.Point(8, 136)
        Me.lblLocalTitle.Name = "lblLocalTitle"
        Me.lblLocalTitle.Size = New System.Drawing.Size(152, 23)
        Me.lblLocalTitle.TabIndex = 52
        Me.lblLocalTitle.Text = "Local title:"
        '
        'lblOriginalTitle
        '
        Me.lblOriginalTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblOriginalTitle.ForeColor = System.Drawing.Color.Black
        Me.lblOriginalTitle.Location = New System.Drawing.Point(8, 160)
        Me.lblOriginalTitle.Name = "lblOriginalTitle"
        Me.lblOriginalTitle.Size = New System.Drawing.Size(152, 23)
        Me.lblOriginalTitle.TabIndex = 53
        Me.lblOriginalTitle.Text = "Original title:"
        '
        'lblProductionYear
        '
        Me.lblProductionYear.BackColor = System.Drawing.Color.Transparent
        Me.lblProductionYear.ForeColor = System.Drawing.Color.Black
        Me.lblProductionYear.Location = New System.Drawing.Point(8, 184)
        Me.lblProductionYear.Name = "lblProductionYear"
        Me.lblProductionYear.Size = New System.Drawing.Size(152, 23)
        Me.lblProductionYear.TabIndex = 54
        Me.lblProductionYear.Text = "Production year:"
        '
        'lblDVDRelease
        '
        Me.lblDVDRelease.BackColor = System.Drawing.Color.Transparent
        Me.lblDVDRelease.ForeColor = System.Drawing.Color.Black
        Me.lblDVDRelease.Location = New System.Drawing.Point(8, 208)
        Me.lblDVDRelease.Name = "lblDVDRelease"
        Me.lblDVDRelease.Size = New System.Drawing.Size(152, 23)
        Me.lblDVDRelease.TabIndex = 55
        Me.lblDVDRelease.Text = "DVD Release:"
        '
        'lblGenre
        '
        Me.lblGenre.BackColor = System.Drawing.Color.Transparent
        Me.lblGenre.ForeColor = System.Drawing.Color.Black
        Me.lblGenre.Location = New System.Drawing.Point(8, 232)
        Me.lblGenre.Name = "lblGenre"
        Me.lblGenre.Size = New System.Drawing.Size(152, 23)
        Me.lblGenre.TabIndex = 56
        Me.lblGenre.Text = "Genre:"
        '
        'lblRating
        '
        Me.lblRating.BackColor = System.Drawing.Color.Transparent
        Me.lblRating.ForeColor = System.Drawing.Color.Black
        Me.lblRating.Location = New System.Drawing.Point(8, 256)
        Me.lblRating.Name = "lblRating"
        Me.lblRating.Size = New System.Drawing.Size(152, 23)
        Me.lblRating.TabIndex = 57
        Me.lblRating.Text = "Rating (0-10):"
        '
        'btnSelectCover
        '
        Me.btnSelectCover.BackColor = System.Drawing.Color.White
        Me.btnSelectCover.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSelectCover.ForeColor = System.Drawing.Color.Navy
        Me.btnSelectCover.Location = New System.Drawing.Point(640, 24)
        Me.btnSelectCover.Name = "btnSelectCover"
        Me.btnSelectCover.Size = New System.Drawing.Size(120, 23)
        Me.btnSelectCover.TabIndex = 58
        Me.btnSelectCover.Text = "Select Cover"
        '
        'picCover
        '
        Me.picCover.BackColor = System.Drawing.Color.Transparent
        Me.picCover.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picCover.Location = New System.Drawing.Point(640, 56)
        Me.picCover.Name = "picCover"
        Me.picCover.Size = New System.Drawing.Size(120, 168)
        Me.picCover.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picCover.TabIndex = 59
        Me.picCover.TabStop = False
        '
        'rbtOnline
        '
        Me.rbtOnline.BackColor = System.Drawing.Color.Transparent
        Me.rbtOnline.Checked = True
        Me.rbtOnline.ForeColor = System.Drawing.Color.Black
        Me.rbtOnline.Location = New System.Drawing.Point(16, 464)
        Me.rbtOnline.Name = "rbtOnline"
        Me.rbtOnline.Size = New System.Drawing.Size(120, 24)
        Me.rbtOnline.TabIndex = 60
        Me.rbtOnline.TabStop = True
        Me.rbtOnline.Text = "Online - On PC"
        '
        'rbtOffline
        '
        Me.rbtOffline.BackColor = System.Drawing.Color.Transparent
        Me.rbtOffline.ForeColor = System.Drawing.Color.Black
        Me.rbtOffline.Location = New System.Drawing.Point(144, 464)
        Me.rbtOffline.Name = "rbtOffline"
        Me.rbtOffline.Size = New System.Drawing.Size(136, 24)
        Me.rbtOffline.TabIndex = 61
        Me.rbtOffline.Text = "Offline - On DVD"
        '
        'txtLocalTitle
        '
        Me.txtLocalTitle.Location = New System.Drawing.Point(168, 136)
        Me.txtLocalTitle.Name = "txtLocalTitle"
        Me.txtLocalTitle.Size = New System.Drawing.Size(296, 20)
        Me.txtLocalTitle.TabIndex = 62
        Me.txtLocalTitle.Text = ""
        '
        'txtOriginalTitle
        '
        Me.txtOriginalTitle.Location = New System.Drawing.Point(168, 160)
        Me.txtOriginalTitle.Name = "txtOriginalTitle"
        Me.txtOriginalTitle.Size = New System.Drawing.Size(296, 20)
        Me.txtOriginalTitle.TabIndex = 63
        Me.txtOriginalTitle.Text = ""
        '
        'txtProductionYear
        '
        Me.txtProductionYear.Location = New System.Drawing.Point(168, 184)
        Me.txtProductionYear.Name = "txtProductionYear"
        Me.txtProductionYear.Size = New System.Drawing.Size(296, 20)
        Me.txtProductionYear.TabIndex = 64
        Me.txtProductionYear.Text = ""
        '
        'txtDVDRelease
        '
        Me.txtDVDRelease.Location = New System.Drawing.Point(168, 208)
        Me.txtDVDRelease.Name = "txtDVDRelease"
        Me.txtDVDRelease.Size = New System.Drawing.Size(88, 20)
        Me.txtDVDRelease.TabIndex = 65
        Me.txtDVDRelease.Text = ""
        '
        'txtRating
        '
        Me.txtRating.Location = New System.Drawing.Point(168, 256)
        Me.txtRating.Name = "txtRating"
        Me.txtRating.Size = New System.Drawing.Size(296, 20)
        Me.txtRating.TabIndex = 67
        Me.txtRating.Text = ""
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(168, 424)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(296, 40)
        Me.txtDescription.TabIndex = 72
        Me.txtDescription.Text = ""
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.ForeColor = System.Drawing.Color.Black
        Me.lblDescription.Location = New System.Drawing.Point(8, 424)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(152, 23)
        Me.lblDescription.TabIndex = 71
        Me.lblDescription.Text = "Description:"
        '
        'txtRuntime
        '
        Me.txtRuntime.Location = New System.Drawing.Point(168, 304)
        Me.txtRuntime.Name = "txtRuntime"
        Me.txtRuntime.Size = New System.Drawing.Size(296, 20)
        Me.txtRuntime.TabIndex = 74
        Me.txtRuntime.Text = ""
        '
        'lblRuntime
        '
        Me.lblRuntime.BackColor = System.Drawing.Color.Transparent
        Me.lblRuntime.ForeColor = System.Drawing.Color.Black
        Me.lblRuntime.Location = New System.Drawing.Point(8, 304)
        Me.lblRuntime.Name = "lblRuntime"
        Me.lblRuntime.Size = New System.Drawing.Size(152, 23)
        Me.lblRuntime.TabIndex = 73
        Me.lblRuntime.Text = "Runtime:"
        '
        'txtDirector
        '
        Me.txtDirector.Location = New System.Drawing.Point(168, 328)
        Me.txtDirector.Name = "txtDirector"
        Me.txtDirector.Size = New System.Drawing.Size(296, 20)
        Me.txtDirector.TabIndex = 76
        Me.txtDirector.Text = ""
        '
        'lblDirector
        '
        Me.lblDirector.BackColor = System.Drawing.Color.Transparent
        Me.lblDirector.ForeColor = System.Drawing.Color.Black
        Me.lblDirector.Location = New System.Drawing.Point(8, 328)
        Me.lblDirector.Name = "lblDirector"
        Me.lblDirector.Size = New System.Drawing.Size(152, 23)
        Me.lblDirector.TabIndex = 75
        Me.lblDirector.Text = "Director:"
        '
        'lstActors
        '
        Me.lstActors.Location = New System.Drawing.Point(520, 232)
        Me.lstActors.Name = "lstActors"
        Me.lstActors.Size = New System.Drawing.Size(240, 212)
        Me.lstActors.TabIndex = 77
        '
        'lblActors
        '
        Me.lblActors.BackColor = System.Drawing.Color.Transparent
        Me.lblActors.ForeColor = System.Drawing.Color.Black
        Me.lblActors.Location = New System.Drawing.Point(472, 232)
        Me.lblActors.Name = "lblActors"
        Me.lblActors.Size = New System.Drawing.Size(48, 40)
        Me.lblActors.TabIndex = 78
        Me.lblActors.Text = "Actors:"
        '
        'txtActor
        '
        Me.txtActor.Location = New System.Drawing.Point(520, 456)
        Me.txtActor.Name = "txtActor"
        Me.txtActor.Size = New System.Drawing.Size(160, 20)
        Me.txtActor.TabIndex = 79
        Me.txtActor.Text = ""
        '
        'btnAddEditActor
        '
        Me.btnAddEditActor.BackColor = System.Drawing.Color.White
        Me.btnAddEditActor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddEditActor.ForeColor = System.Drawing.Color.Navy
        Me.btnAddEditActor.Location = New System.Drawing.Point(688, 456)
        Me.btnAddEditActor.Name = "btnAddEditActor"
        Me.btnAddEditActor.TabIndex = 80
        Me.btnAddEditActor.Text = "Add"
        '
        'btnRemove
        '
        Me.btnRemove.BackColor = System.Drawing.Color.White
        Me.btnRemove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRemove.ForeColor = System.Drawing.Color.Navy
        Me.btnRemove.Location = New System.Drawing.Point(688, 480)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.TabIndex = 81
        Me.btnRemove.Text = "Remove"
        '
        'cmbProvider
        '
        Me.cmbProvider.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProvider.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmbProvider.Location = New System.Drawing.Point(248, 24)
        Me.cmbProvider.Name = "cmbProvider"
        Me.cmbProvider.Size = New System.Drawing.Size(136, 21)
        Me.cmbProvider.TabIndex = 82
        '
        'picActor
        '
        Me.picActor.BackColor = System.Drawing.Color.Transparent
        Me.picActor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picActor.Location = New System.Drawing.Point(520, 56)
        Me.picActor.Name = "picActor"
        Me.picActor.Size = New System.Drawing.Size(120, 168)
        Me.picActor.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picActor.TabIndex = 83
        Me.picActor.TabStop = False
        Me.picActor.Visible = False
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(8, 24)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(232, 20)
        Me.txtSearch.TabIndex = 46
        Me.txtSearch.Text = ""
        '
        'lblEdit
        '
        Me.lblEdit.BackColor = System.Drawing.Color.Transparent
        Me.lblEdit.ForeColor = System.Drawing.Color.Black
        Me.lblEdit.Location = New System.Drawing.Point(8, 48)
        Me.lblEdit.Name = "lblEdit"
        Me.lblEdit.Size = New System.Drawing.Size(192, 16)
        Me.lblEdit.TabIndex = 84
        Me.lblEdit.Text = "Or select title to edit:"
        '
        'cmbMovies
        '
        Me.cmbMovies.Location = New System.Drawing.Point(8, 64)
        Me.cmbMovies.Name = "cmbMovies"
        Me.cmbMovies.Size = New System.Drawing.Size(376, 21)
        Me.cmbMovies.TabIndex = 85
        '
        'btnDeleteTitle
        '
        Me.btnDeleteTitle.BackColor = System.Drawing.Color.White
        Me.btnDeleteTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDeleteTitle.ForeColor = System.Drawing.Color.Navy
        Me.btnDeleteTitle.Location = New System.Drawing.Point(112, 488)
        Me.btnDeleteTitle.Name = "btnDeleteTitle"
        Me.btnDeleteTitle.Size = New System.Drawing.Size(96, 23)
        Me.btnDeleteTitle.TabIndex = 86
        Me.btnDeleteTitle.Text = "Delete Title"
        Me.btnDeleteTitle.Visible = False
        '
        'btnCancelEdit
        '
        Me.btnCancelEdit.BackColor = System.Drawing.Color.White
        Me.btnCancelEdit.Enabled = False
        Me.btnCancelEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancelEdit.ForeColor = System.Drawing.Color.Navy
        Me.btnCancelEdit.Location = New System.Drawing.Point(390, 63)
        Me.btnCancelEdit.Name = "btnCancelEdit"
        Me.btnCancelEdit.TabIndex = 87
        Me.btnCancelEdit.Text = "Cancel"
        '
        'txtTagLine
        '
        Me.txtTagLine.Location = New System.Drawing.Point(168, 352)
        Me.txtTagLine.Name = "txtTagLine"
        Me.txtTagLine.Size = New System.Drawing.Size(296, 20)
        Me.txtTagLine.TabIndex = 88
        Me.txtTagLine.Text = ""
        '
        'lblTagLine
        '
        Me.lblTagLine.BackColor = System.Drawing.Color.Transparent
        Me.lblTagLine.ForeColor = System.Drawing.Color.Black
        Me.lblTagLine.Location = New System.Drawing.Point(8, 352)
        Me.lblTagLine.Name = "lblTagLine"
        Me.lblTagLine.Size = New System.Drawing.Size(152, 23)
        Me.lblTagLine.TabIndex = 89
        Me.lblTagLine.Text = "Tagline:"
        '
        'chkWatched
        '
        Me.chkWatched.BackColor = System.Drawing.Color.Transparent
        Me.chkWatched.ForeColor = System.Drawing.Color.Black
        Me.chkWatched.Location = New System.Drawing.Point(392, 464)
        Me.chkWatched.Name = "chkWatched"
        Me.chkWatched.Size = New System.Drawing.Size(72, 24)
        Me.chkWatched.TabIndex = 91
        Me.chkWatched.Text = "Watched"
        '
        'txtTrailerUrl
        '
        Me.txtTrailerUrl.Location = New System.Drawing.Point(168, 280)
        Me.txtTrailerUrl.Name = "txtTrailerUrl"
        Me.txtTrailerUrl.Size = New System.Drawing.Size(296, 20)
        Me.txtTrailerUrl.TabIndex = 95
        Me.txtTrailerUrl.Text = ""
        '
        'lblTrailerUrl
        '
        Me.lblTrailerUrl.BackColor = System.Drawing.Color.Transparent
        Me.lblTrailerUrl.ForeColor = System.Drawing.Color.Black
        Me.lblTrailerUrl.Location = New System.Drawing.Point(8, 280)
        Me.lblTrailerUrl.Name = "lblTrailerUrl"
        Me.lblTrailerUrl.Size = New System.Drawing.Size(152, 23)
        Me.lblTrailerUrl.TabIndex = 94
        Me.lblTrailerUrl.Text = "Trailer url:"
        '
        'lblMPAARating
        '
        Me.lblMPAARating.BackColor = System.Drawing.Color.Transparent
        Me.lblMPAARating.ForeColor = System.Drawing.Color.Black
        Me.lblMPAARating.Location = New System.Drawing.Point(8, 376)
        Me.lblMPAARating.Name = "lblMPAARating"
        Me.lblMPAARating.Size = New System.Drawing.Size(152, 23)
        Me.lblMPAARating.TabIndex = 97
        Me.lblMPAARating.Text = "MPAA Rating:"
        '
        'cmbMPAARating
        '
        Me.cmbMPAARating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMPAARating.Location = New System.Drawing.Point(168, 376)
        Me.cmbMPAARating.Name = "cmbMPAARating"
        Me.cmbMPAARating.Size = New System.Drawing.Size(296, 21)
        Me.cmbMPAARating.TabIndex = 98
        '
        'txtMPAARatingCause
        '
        Me.txtMPAARatingCause.Location = New System.Drawing.Point(168, 400)
        Me.txtMPAARatingCause.Name = "txtMPAARatingCause"
        Me.txtMPAARatingCause.Size = New System.Drawing.Size(296, 20)
        Me.txtMPAARatingCause.TabIndex = 99
        Me.txtMPAARatingCause.Text = ""
        '
        'lblMPAARatingCause
        '
        Me.lblMPAARatingCause.BackColor = System.Drawing.Color.Transparent
        Me.lblMPAARatingCause.ForeColor = System.Drawing.Color.Black
        Me.lblMPAARatingCause.Location = New System.Drawing.Point(8, 400)
        Me.lblMPAARatingCause.Name = "lblMPAARatingCause"
        Me.lblMPAARatingCause.Size = New System.Drawing.Size(152, 23)
        Me.lblMPAARatingCause.TabIndex = 100
        Me.lblMPAARatingCause.Text = "MPAA Rating cause:"
        '
        'SelectImportFile
        '
        Me.SelectImportFile.Filter = "XML File|*.xml"
        Me.SelectImportFile.Title = "Choose DVD Profiler exported database"
        '
        'SelectImportFolder
        '
        Me.SelectImportFolder.Description = "Select folder where DVD Profiler is installed"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mitFile, Me.mitSupport})
        '
        'mitFile
        '
        Me.mitFile.Index = 0
        Me.mitFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mitDatabase, Me.mitImport, Me.MenuItem5, Me.mitExit})
        Me.mitFile.Text = "File"
        '
        'mitDatabase
        '
        Me.mitDatabase.Index = 0
        Me.mitDatabase.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mitDatabaseOpen})
        Me.mitDatabase.Text = "Database"
        '
        'mitDatabaseOpen
        '
        Me.mitDatabaseOpen.Index = 0
        Me.mitDatabaseOpen.Text = "Open"
        '
        'mitImport
        '
        Me.mitImport.Index = 1
        Me.mitImport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mitDVDProfiler, Me.mitOnlineTitles, Me.mitOfflineTitles})
        Me.mitImport.Text = "Import"
        '
        'mitDVDProfiler
        '
        Me.mitDVDProfiler.Index = 0
        Me.mitDVDProfiler.Text = "DVD Profiler XML"
        '
        'mitOnlineTitles
        '
        Me.mitOnlineTitles.Index = 1
        Me.mitOnlineTitles.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mitAllFolders, Me.mitNewFolders})
        Me.mitOnlineTitles.Text = "Online Titles"
        '
        'mitAllFolders
        '
        Me.mitAllFolders.Index = 0
        Me.mitAllFolders.Text = "All Folders"
        '
        'mitNewFolders
        '
        Me.mitNewFolders.Index = 1
        Me.mitNewFolders.Text = "New Folders"
        '
        'mitOfflineTitles
        '
        Me.mitOfflineTitles.Index = 2
        Me.mitOfflineTitles.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mitTextFile})
        Me.mitOfflineTitles.Text = "Offline Titles"
        '
        'mitTextFile
        '
        Me.mitTextFile.Index = 0
        Me.mitTextFile.Text = "Text File"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 2
        Me.MenuItem5.Text = "-"
        '
        'mitExit
        '
        Me.mitExit.Index = 3
        Me.mitExit.Text = "Exit"
        '
        'mitSupport
        '
        Me.mitSupport.Index = 1
        Me.mitSupport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mitForum, Me.mitUpdates, Me.MenuItem6, Me.mitAbout})
        Me.mitSupport.Text = "Support"
        '
        'mitForum
        '
        Me.mitForum.Index = 0
        Me.mitForum.Text = "My Movies Forum"
        '
        'mitUpdates
        '
        Me.mitUpdates.Index = 1
        Me.mitUpdates.Text = "Check For Updates"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 2
        Me.MenuItem6.Text = "-"
        '
        'mitAbout
        '
        Me.mitAbout.Index = 3
        Me.mitAbout.Text = "About"
        '
        'btnImportCover
        '
        Me.btnImportCover.BackColor = System.Drawing.Color.White
        Me.btnImportCover.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnImportCover.Location = New System.Drawing.Point(520, 24)
        Me.btnImportCover.Name = "btnImportCover"
        Me.btnImportCover.Size = New System.Drawing.Size(120, 23)
        Me.btnImportCover.TabIndex = 101
        Me.btnImportCover.Text = "Import Cover"
        '
        'OpenDatabaseFile
        '
        Me.OpenDatabaseFile.Filter = "My Movies Database|*.mdb"
        Me.OpenDatabaseFile.Title = "Locate Database"
        '
        'txtGenre
        '
        Me.txtGenre.Location = New System.Drawing.Point(168, 232)
        Me.txtGenre.Name = "txtGenre"
        Me.txtGenre.Size = New System.Drawing.Size(296, 20)
        Me.txtGenre.TabIndex = 102
        Me.txtGenre.Text = ""
        '
        'lblDateFormat
        '
        Me.lblDateFormat.BackColor = System.Drawing.Color.Transparent
        Me.lblDateFormat.ForeColor = System.Drawing.Color.Black
        Me.lblDateFormat.Location = New System.Drawing.Point(256, 212)
        Me.lblDateFormat.Name = "lblDateFormat"
        Me.lblDateFormat.Size = New System.Drawing.Size(152, 15)
        Me.lblDateFormat.TabIndex = 103
        '
        'AddMovie
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(236, Byte), CType(240, Byte), CType(245, Byte))
        Me.ClientSize = New System.Drawing.Size(784, 537)
        Me.Controls.Add(Me.lblDateFormat)
        Me.Controls.Add(Me.txtGenre)
        Me.Controls.Add(Me.btnImportCover)
        Me.Controls.Add(Me.txtMPAARatingCause)
        Me.Controls.Add(Me.txtTrailerUrl)
        Me.Controls.Add(Me.txtTagLine)
        Me.Controls.Add(Me.txtLocalTitle)
        Me.Controls.Add(Me.txtOriginalTitle)
        Me.Controls.Add(Me.txtProductionYear)
        Me.Controls.Add(Me.txtDVDRelease)
        Me.Controls.Add(Me.txtRating)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.txtRuntime)
        Me.Controls.Add(Me.txtDirector)
        Me.Controls.Add(Me.txtActor)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.rbtOnline)
        Me.Controls.Add(Me.lblMPAARatingCause)
        Me.Controls.Add(Me.cmbMPAARating)
        Me.Controls.Add(Me.lblMPAARating)
        Me.Controls.Add(Me.lblTrailerUrl)
        Me.Controls.Add(Me.chkWatched)
        Me.Controls.Add(Me.lblTagLine)
        Me.Controls.Add(Me.btnCancelEdit)
        Me.Controls.Add(Me.btnDeleteTitle)
        Me.Controls.Add(Me.cmbMovies)
        Me.Controls.Add(Me.lblEdit)
        Me.Controls.Add(Me.lblSearch)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.lstResults)
        Me.Controls.Add(Me.btnAddTitle)
        Me.Controls.Add(Me.lblLocalTitle)
        Me.Controls.Add(Me.lblOriginalTitle)
        Me.Controls.Add(Me.lblProductionYear)
        Me.Controls.Add(Me.lblDVDRelease)
        Me.Controls.Add(Me.lblGenre)
        Me.Controls.Add(Me.lblRating)
        Me.Controls.Add(Me.btnSelectCover)
        Me.Controls.Add(Me.picCover)
        Me.Controls.Add(Me.rbtOffline)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblRuntime)
        Me.Controls.Add(Me.lblDirector)
        Me.Controls.Add(Me.lstActors)
        Me.Controls.Add(Me.lblActors)
        Me.Controls.Add(Me.btnAddEditActor)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.cmbProvider)
        Me.Controls.Add(Me.picActor)
        Me.ForeColor = System.Drawing.Color.Navy
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "AddMovie"
        Me.Text = "Edit collection"
        Me.ResumeLayout(False)

    End Sub

#End Region


End Class
