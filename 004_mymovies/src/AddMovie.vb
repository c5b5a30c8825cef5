' Defines a Windows Forms dialog for entering or editing a movie's details, shared across partial
' class files. It declares the designer's controls along with a set of colours, lookup tables and
' lists that hold per-form state. The constructor turns on visual styles before
' InitializeComponent builds the controls. Dispose releases the designer's component container
' before the base form cleans up.
Imports System.Xml
Partial Public Class AddMovie : Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets Handles clauses elsewhere in the class attach to these controls, and
    ''' assigning a new instance moves those handlers to it.
    ''' </summary>
    Friend WithEvents OpenCoverFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SelectVideoFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents lstResults As System.Windows.Forms.ListBox
    Friend WithEvents btnAddTitle As System.Windows.Forms.Button
    Friend WithEvents btnSelectCover As System.Windows.Forms.Button
    Friend WithEvents picCover As System.Windows.Forms.PictureBox
    Friend WithEvents rbtOnline As System.Windows.Forms.RadioButton
    Friend WithEvents rbtOffline As System.Windows.Forms.RadioButton
    Friend WithEvents txtLocalTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtOriginalTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtProductionYear As System.Windows.Forms.TextBox
    Friend WithEvents txtDVDRelease As System.Windows.Forms.TextBox
    Friend WithEvents txtRating As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtRuntime As System.Windows.Forms.TextBox
    Friend WithEvents lblRuntime As System.Windows.Forms.Label
    Friend WithEvents txtDirector As System.Windows.Forms.TextBox
    Friend WithEvents txtActor As System.Windows.Forms.TextBox
    Friend WithEvents btnAddEditActor As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents picActor As System.Windows.Forms.PictureBox
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents lblEdit As System.Windows.Forms.Label
    Friend WithEvents cmbMovies As System.Windows.Forms.ComboBox
    Friend WithEvents btnCancelEdit As System.Windows.Forms.Button
    Friend WithEvents btnDeleteTitle As System.Windows.Forms.Button
    Friend WithEvents txtTagLine As System.Windows.Forms.TextBox
    Friend WithEvents lblTagLine As System.Windows.Forms.Label
    Friend WithEvents chkWatched As System.Windows.Forms.CheckBox
    Friend WithEvents lstActors As System.Windows.Forms.ListBox
    Friend WithEvents txtTrailerUrl As System.Windows.Forms.TextBox
    Friend WithEvents cmbMPAARating As System.Windows.Forms.ComboBox
#End Region

    ''' <summary>
    ''' Fixed RGB colours, created once for each form instance.
    ''' </summary>
    Private grad1 As Color = Color.FromArgb(165, 194, 245)
    Private grad2 As Color = Color.FromArgb(209, 232, 255)
    Private grad3 As Color = Color.FromArgb(255, 210, 151)
    Private grad4 As Color = Color.FromArgb(241, 241, 231)
    Private linhalight As Color = Color.FromArgb(169, 184, 215)
    Private linha As Color = Color.FromArgb(10, 47, 115)
    ''' <summary>
    ''' An untyped Hashtable, so its keys and values are Object and need casts when read.
    ''' </summary>
    Private hshDataProviders As New Hashtable
    Private strDirectorName As String = ""
    Private strDirectorDataProvider As String = ""
    Private strDirectorIdentifier As String = ""
    Private strFocusTableHtml As String = ""
    ''' <summary>
    ''' Starts True, so the first pass through any code that checks it can be told apart from later
    ''' passes.
    ''' </summary>
    Private bolFirstLoad As Boolean = True
    ''' <summary>
    ''' Stays Nothing until something assigns a document, so readers must check for Nothing first.
    ''' </summary>
    Private xmlLocalization As XmlDocument = Nothing
    ''' <summary>
    ''' Untyped ArrayLists whose elements come back as Object.
    ''' </summary>
    Private aryMovieIds As New ArrayList
    Private aryActorDataProviders As New ArrayList
    Private aryActorIdentifiers As New ArrayList
    Private aryActorCharacters As New ArrayList
    Private aryEditMovieIds As New ArrayList
    ''' <summary>
    ''' Starts at zero for each new form.
    ''' </summary>
    Private intOfflineDiscNumber As Integer = 0
    Private strDataProviderName As String = ""
    Private strDataProviderId As String = ""
    ''' <summary>
    ''' Thirty genre names in a fixed order, at indexes 0 to 29, with "Other" last.
    ''' </summary>
    Private aryGenres() As String = {"Accessories", "Action", "Adult", "Adventure", "Animation", "Anime", "Classic", "Comedy", "Crime", "Documentary", "Drama", "Family", _
    "Fantasy", "Film-Noir", "Foreign", "Horror", "Martial Arts", "Music", "Musical", "Mystery", "Romance", "Science-Fiction", "Short", "Special Interest", "Sports", "Suspense/Thriller", "Television", "War", "Western", "Other"}

    ''' <summary>
    ''' Created together with the form and public, so callers can reach it directly.
    ''' </summary>
    Public StatusBar As New ProgressStatus

    ''' <summary>
    ''' Shared, so every AddMovie instance reads and writes the same single value.
    ''' </summary>
    Public Shared strImportStatus As String = ""

    Public Sub New()
        MyBase.New()
        ' Visual styles must be enabled before controls are created, which is why this runs ahead
        ' of InitializeComponent.
        Application.EnableVisualStyles()
        Application.DoEvents()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components may be Nothing if the designer added no components, so it is only disposed
        ' when present and when disposing is True.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
