<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The windows of mymovies.exe, created with their resources (run under Xvfb).
''' </summary>
Public Class Forms : Inherits InstalledTest

    <Fact>
    Public Sub MainFormAndAboutLoadTheirResources()
        Using frm As New mymovies.AddMovie
            Assert.NotNull(frm.Icon)
        End Using
        Using frm As New mymovies.About
            Assert.NotNull(frm.BackgroundImage)
            Assert.NotNull(CType(frm.Controls("picDonate"), PictureBox).Image)
        End Using
    End Sub

    <Fact>
    Public Sub ImportCoverHandsBackItsCoverAndSearchText()
        Dim strFile As String = Install.Root & "importcover.png"
        Using bmp As New Bitmap(40, 60)
            bmp.Save(strFile, Imaging.ImageFormat.Png)
        End Using
        Using frm As New mymovies.ImportCover
            frm.LoadCover(strFile)
            Assert.IsType(Of TextBox)(frm.Controls("txtSearch"))
            Assert.Equal(New Size(40, 60), CType(frm.Controls("picCover"), PictureBox).Image.Size)
        End Using
    End Sub

End Class
