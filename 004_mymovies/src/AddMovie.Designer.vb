Partial Class AddMovie
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtMPAARatingCause As System.Windows.Forms.TextBox
    Friend WithEvents lblMPAARatingCause As System.Windows.Forms.Label
    Friend WithEvents lblSearch As System.Windows.Forms.Label
    Friend WithEvents lblLocalTitle As System.Windows.Forms.Label
    Friend WithEvents lblOriginalTitle As System.Windows.Forms.Label
    Friend WithEvents lblProductionYear As System.Windows.Forms.Label
    Friend WithEvents lblDVDRelease As System.Windows.Forms.Label
    Friend WithEvents lblGenre As System.Windows.Forms.Label
    Friend WithEvents lblRating As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblDirector As System.Windows.Forms.Label
    Friend WithEvents lblTrailerUrl As System.Windows.Forms.Label
    Friend WithEvents lblMPAARating As System.Windows.Forms.Label
    Friend WithEvents lblActors As System.Windows.Forms.Label
    Friend WithEvents SelectImportFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SelectImportFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents sbpStatus As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpTotalMovies As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpTotalActors As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpTotalDirectors As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mitImport As System.Windows.Forms.MenuItem
    Friend WithEvents mitDVDProfiler As System.Windows.Forms.MenuItem
    Friend WithEvents mitExit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents mitFile As System.Windows.Forms.MenuItem
    Friend WithEvents mitSupport As System.Windows.Forms.MenuItem
    Friend WithEvents mitForum As System.Windows.Forms.MenuItem
    Friend WithEvents mitUpdates As System.Windows.Forms.MenuItem
    Friend WithEvents mitAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mitOnlineTitles As System.Windows.Forms.MenuItem
    Friend WithEvents mitOfflineTitles As System.Windows.Forms.MenuItem
    Friend WithEvents mitAllFolders As System.Windows.Forms.MenuItem
    Friend WithEvents mitNewFolders As System.Windows.Forms.MenuItem
    Friend WithEvents mitTextFile As System.Windows.Forms.MenuItem
    Friend WithEvents btnImportCover As System.Windows.Forms.Button
    Friend WithEvents cmbProvider As System.Windows.Forms.ComboBox
    Friend WithEvents OpenDatabaseFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents mitDatabase As System.Windows.Forms.MenuItem
    Friend WithEvents mitDatabaseOpen As System.Windows.Forms.MenuItem
    Friend WithEvents txtGenre As System.Windows.Forms.TextBox
    Friend WithEvents lblDateFormat As System.Windows.Forms.Label

End Class
