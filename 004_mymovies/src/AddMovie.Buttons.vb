' Handles two buttons on the form that adds or edits a movie: one stores a title and the other
' picks its cover image. When no movie is selected in cmbMovies the title is added, and when one
' is selected it is updated. An online title is tied to a video folder and an offline title to a
' disc number typed by the user. When updating with a cover shown, four JPEG files are written to
' the Covers folder under one GUID: the full image, a thumbnail, and two thumbnails carrying the
' Online or Out badge. Picking a cover loads it into picCover and, if the search box is empty,
' fills it with the name of the cover's folder.
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

    Private Sub btnAddTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTitle.Click
        ' An index of -1 means no movie is selected, so this branch adds a new title and the Else
        ' branch updates the selected one.
        If cmbMovies.SelectedIndex = -1 Then
            ' Both branches require a local title and otherwise show message 10067; if neither
            ' radio button is checked, the click does nothing.
            If txtLocalTitle.Text <> "" Then
                If rbtOnline.Checked = True Then
                    Dim folder As String = OpenCoverFile.FileName
                    ' In VB a string compared to Nothing is compared as an empty string, so an
                    ' empty FileName also reaches the Else and leaves folder empty.
                    If folder <> Nothing Then
                        If folder <> "" Then
                            ' Keeps the path up to and including the last separator, so the folder
                            ' dialog opens where the cover was picked. With no separator, InStrRev
                            ' returns 0 and the result is empty.
                            folder = Mid(OpenCoverFile.FileName, 1, InStrRev(OpenCoverFile.FileName, IO.Path.DirectorySeparatorChar))
                        End If
                    Else
                        folder = ""
                    End If
                    SelectVideoFolder.SelectedPath = folder
                    If SelectVideoFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ' An online title is stored with its folder and disc number 0, while an
                        ' offline title below gets Nothing for the folder and the typed number.
                        AddTitle(SelectVideoFolder.SelectedPath, 0)
                    End If
                ElseIf rbtOffline.Checked = True Then
                    Dim myStr As String = Nothing
                    ' The default response 0 is shown as "0" in the input box.
                    myStr = InputBox(LocalizationString(10064), LocalizationString(10065), 0)
                    ' InputBox returns an empty string both on Cancel and on a blank entry, so
                    ' either one jumps to the end without a message.
                    If myStr = "" Then GoTo CancelOffl
                    If IsNumeric(myStr) Then
                        ' IsNumeric also accepts decimals, which CInt rounds to even (e.g. "2.5"
                        ' gives 2), and a value beyond the Integer range makes CInt throw
                        ' OverflowException.
                        Dim mynumber As Integer = CInt(myStr)
                        AddTitle(Nothing, mynumber)
                    Else
                        MsgBox(LocalizationString(10066))
                    End If
                End If
            Else
                MsgBox(LocalizationString(10067))
            End If
        Else
            If txtLocalTitle.Text <> "" Then
                If rbtOnline.Checked = True Then
                    ' Unlike the add branch, SelectedPath is not preset here, so the dialog opens
                    ' at whatever path it last held.
                    If SelectVideoFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ' Covers are regenerated only when a picture is shown, but UpdateTitle
                        ' runs either way.
                        If picCover.Image IsNot Nothing Then
                            ' A fresh GUID per save gives new file names, so earlier cover files
                            ' are not overwritten; the four files differ only by the prefixes tmb,
                            ' onl and out.
                            Dim Newfilename As String = System.Guid.NewGuid().ToString
                            Dim filename As String = Newfilename & ".jpg"
                            Dim filename_tmb As String = "tmb" & Newfilename & ".jpg"
                            Dim filename_onl As String = "onl" & Newfilename & ".jpg"
                            Dim filename_out As String = "out" & Newfilename & ".jpg"
                            picCover.Image.Save(GetDatabasePath() & "Covers/" & filename, System.Drawing.Imaging.ImageFormat.Jpeg)

                            Dim imgWidth As Integer = 1
                            Dim imgHeight As Integer = 1
                            Dim width As Integer = picCover.Image.Width
                            Dim Height As Integer = picCover.Image.Height
                            Dim parts As Double = width / 100
                            Dim parts1 As Double = Height / 140

                            ' The image is fitted inside a 100x140 box keeping its aspect ratio;
                            ' e.g. 400x500 gives parts 4 and parts1 about 3.57, so 100x125, while
                            ' 300x600 gives 3 and about 4.29, so 70x140.
                            If (parts > parts1) Then
                                imgWidth = 100
                                imgHeight = CInt(Height * (100 / width))
                            Else
                                imgWidth = CInt(width * (140 / Height))
                                imgHeight = 140
                            End If

                            Dim myNewBitmap1 As System.Drawing.Bitmap

                            Dim gr As System.Drawing.Graphics
                            ' The Bitmap constructor already makes a scaled copy; drawing the
                            ' original again with bicubic interpolation replaces it with a
                            ' smoother scaling before saving.
                            myNewBitmap1 = New System.Drawing.Bitmap(picCover.Image, imgWidth, imgHeight)
                            gr = System.Drawing.Graphics.FromImage(myNewBitmap1)
                            gr.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            gr.DrawImage(picCover.Image, 0, 0, imgWidth, imgHeight)
                            myNewBitmap1.Save(GetDatabasePath() & "Covers/" & filename_tmb, System.Drawing.Imaging.ImageFormat.Jpeg)
                            ' The Graphics and bitmap are released only after Save, since the file
                            ' is written from the bitmap's pixels.
                            gr.Dispose()
                            myNewBitmap1.Dispose()


                            Dim p As System.Drawing.Bitmap
                            Dim gr3 As System.Drawing.Graphics
                            p = New System.Drawing.Bitmap(picCover.Image, imgWidth, imgHeight)
                            gr3 = System.Drawing.Graphics.FromImage(p)
                            gr3.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            gr3.DrawImage(picCover.Image, 0, 0, imgWidth, imgHeight)
                            Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Online.png")
                                ' The 56x56 badge is placed at the top-right corner, its left edge
                                ' 56 pixels in from the thumbnail's right edge.
                                gr3.DrawImage(imgBadge, imgWidth - 56, 0, 56, 56)
                            End Using
                            p.Save(GetDatabasePath() & "Covers/" & filename_onl, System.Drawing.Imaging.ImageFormat.Jpeg)
                            gr3.Dispose()
                            p.Dispose()

                            Dim p1 As System.Drawing.Bitmap
                            Dim gr4 As System.Drawing.Graphics
                            p1 = New System.Drawing.Bitmap(picCover.Image, imgWidth, imgHeight)
                            gr4 = System.Drawing.Graphics.FromImage(p1)
                            gr4.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            gr4.DrawImage(picCover.Image, 0, 0, imgWidth, imgHeight)
                            Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Out.png")
                                gr4.DrawImage(imgBadge, imgWidth - 56, 0, 56, 56)
                            End Using
                            p1.Save(GetDatabasePath() & "Covers/" & filename_out, System.Drawing.Imaging.ImageFormat.Jpeg)
                            gr4.Dispose()
                            p1.Dispose()
                            ' The dialog's FileName now points at the copy in the Covers folder
                            ' rather than the file the user picked; this line uses a backslash
                            ' where the saves use "/", and Windows accepts both.
                            OpenCoverFile.FileName = GetDatabasePath() & "Covers\" & filename
                        End If
                        ' Called after all cover files are written and FileName is updated.
                        UpdateTitle(SelectVideoFolder.SelectedPath, 0)
                    End If
                ElseIf rbtOffline.Checked = True Then
                    Dim myStr As String = Nothing
                    ' The input box is prefilled with the current offline disc number instead of
                    ' 0.
                    myStr = InputBox(LocalizationString(10064), LocalizationString(10065), CInt(intOfflineDiscNumber))
                    If myStr = "" Then GoTo CancelOffl2
                    If IsNumeric(myStr) Then
                        Dim mynumber As Integer = CInt(myStr)
                        ' Same four-file cover pipeline as the online branch, then the title is
                        ' updated with the typed disc number and no folder.
                        If picCover.Image IsNot Nothing Then
                            Dim Newfilename As String = System.Guid.NewGuid().ToString
                            Dim filename As String = Newfilename & ".jpg"
                            Dim filename_tmb As String = "tmb" & Newfilename & ".jpg"
                            Dim filename_onl As String = "onl" & Newfilename & ".jpg"
                            Dim filename_out As String = "out" & Newfilename & ".jpg"
                            picCover.Image.Save(GetDatabasePath() & "Covers/" & filename, System.Drawing.Imaging.ImageFormat.Jpeg)

                            Dim imgWidth As Integer = 1
                            Dim imgHeight As Integer = 1
                            Dim width As Integer = picCover.Image.Width
                            Dim Height As Integer = picCover.Image.Height
                            Dim parts As Double = width / 100
                            Dim parts1 As Double = Height / 140

                            If (parts > parts1) Then
                                imgWidth = 100
                                imgHeight = CInt(Height * (100 / width))
                            Else
                                imgWidth = CInt(width * (140 / Height))
                                imgHeight = 140
                            End If

                            Dim myNewBitmap1 As System.Drawing.Bitmap

                            Dim gr As System.Drawing.Graphics
                            myNewBitmap1 = New System.Drawing.Bitmap(picCover.Image, imgWidth, imgHeight)
                            gr = System.Drawing.Graphics.FromImage(myNewBitmap1)
                            gr.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            gr.DrawImage(picCover.Image, 0, 0, imgWidth, imgHeight)
                            myNewBitmap1.Save(GetDatabasePath() & "Covers/" & filename_tmb, System.Drawing.Imaging.ImageFormat.Jpeg)
                            gr.Dispose()
                            myNewBitmap1.Dispose()


                            Dim p As System.Drawing.Bitmap
                            Dim gr3 As System.Drawing.Graphics
                            p = New System.Drawing.Bitmap(picCover.Image, imgWidth, imgHeight)
                            gr3 = System.Drawing.Graphics.FromImage(p)
                            gr3.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            gr3.DrawImage(picCover.Image, 0, 0, imgWidth, imgHeight)
                            Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Online.png")
                                gr3.DrawImage(imgBadge, imgWidth - 56, 0, 56, 56)
                            End Using
                            p.Save(GetDatabasePath() & "Covers/" & filename_onl, System.Drawing.Imaging.ImageFormat.Jpeg)
                            gr3.Dispose()
                            p.Dispose()

                            Dim p1 As System.Drawing.Bitmap
                            Dim gr4 As System.Drawing.Graphics
                            p1 = New System.Drawing.Bitmap(picCover.Image, imgWidth, imgHeight)
                            gr4 = System.Drawing.Graphics.FromImage(p1)
                            gr4.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            gr4.DrawImage(picCover.Image, 0, 0, imgWidth, imgHeight)
                            Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Out.png")
                                gr4.DrawImage(imgBadge, imgWidth - 56, 0, 56, 56)
                            End Using
                            p1.Save(GetDatabasePath() & "Covers/" & filename_out, System.Drawing.Imaging.ImageFormat.Jpeg)
                            gr4.Dispose()
                            p1.Dispose()
                            OpenCoverFile.FileName = GetDatabasePath() & "Covers\" & filename
                        End If
                        UpdateTitle(Nothing, mynumber)
                    Else
                        MsgBox(LocalizationString(10066))
                    End If
                End If
            Else
                MsgBox(LocalizationString(10067))
            End If
        End If
' Both labels mark the end of the handler, so a cancelled disc-number prompt in either branch
' leaves it without further action.
CancelOffl:
CancelOffl2:
    End Sub


    Private Sub btnSelectCover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectCover.Click
        If OpenCoverFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim myimage As String = OpenCoverFile.FileName
            ' Image.FromFile keeps the chosen file open for as long as the loaded image lives.
            picCover.Image = System.Drawing.Image.FromFile(myimage)
            ' The folder name is suggested only when the user has not typed a search text already.
            If txtSearch.Text = "" Then
                Dim strFolderName As String = OpenCoverFile.FileName
                If strFolderName IsNot Nothing Then
                    If strFolderName <> "" Then
                        ' Cuts off the file name and the separator before it, leaving the folder
                        ' that holds the cover.
                        strFolderName = Mid(OpenCoverFile.FileName, 1, InStrRev(OpenCoverFile.FileName, IO.Path.DirectorySeparatorChar) - 1)
                    End If
                    ' The second step keeps the text after the last separator, e.g.
                    ' "C:\Movies\Alien\cover.jpg" becomes "C:\Movies\Alien" and then "Alien"; for
                    ' "C:\cover.jpg" InStrRev finds nothing and "C:" stays whole.
                    If strFolderName <> "" Then
                        strFolderName = Mid(strFolderName, InStrRev(strFolderName, IO.Path.DirectorySeparatorChar) + 1, Len(strFolderName) - InStrRev(strFolderName, IO.Path.DirectorySeparatorChar))
                    End If
                Else
                    strFolderName = ""
                End If
                txtSearch.Text = strFolderName
            End If
        End If
    End Sub

End Class
