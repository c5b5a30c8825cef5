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
            picCover.Image = Image.FromFile(dlgOpenFile.FileName)
        End If
    End Sub

End Class
