''' <summary>
''' Brings in a cover image from a file, with an optional title for the search box. AddMovie
''' reads txtSearch and picCover after OK.
''' </summary>
Public Class ImportCover

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnSelectFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFile.Click
        If dlgOpenFile.ShowDialog(Me) = DialogResult.OK Then
            LoadCover(dlgOpenFile.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Shows the image file as the cover.
    ''' </summary>
    Public Sub LoadCover(ByVal strFile As String)
        ' Read through a copy, so the file is not held locked while the image is shown.
        Using imgFile As Image = Image.FromFile(strFile)
            picCover.Image = New Bitmap(imgFile)
        End Using
    End Sub

End Class
