' Builds pipe-delimited lists of folders for browsing and copying, saves a cover image with three
' small JPEG variants, and keeps a three-entry start-menu table in an Access database. Folder
' entries come from registry-backed configuration helpers and from WMI queries for drive roots.
' Each list is built by appending an entry plus "|" and then trimming the final separator. File
' and database locations come from GetDatabasePath and GetInstallPath.
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Win32

Imports Microsoft.VisualBasic
Imports System.Management
Imports System.Drawing

Imports System.Data.OleDb

Partial Class collection

    ''' <summary>
    ''' Adds sources in a fixed order: the DVDCopy folders under LocalMachine, then the CurrentUser
    ''' video folders, then the drive roots. The last two are added only when their setting equals
    ''' 1. For example, folder "C:\A" and drive "D:" give "C:\A|D:\".
    ''' </summary>
    Function CopyFolders() As String
        Dim alFolders As ArrayList
        Dim strFolder As String
        Dim strFolders As String

        alFolders = GetConfigurationFolderCollection("Software\My Movies\MediaFolders\DVDCopy", "LocalMachine")

        For Each strFolder In alFolders
            strFolders = strFolders & strFolder & "|"
        Next

        If GetMachineConfigurationString("DVDCopySource-VideoFolders") = 1 Then
            alFolders = GetConfigurationFolderCollection("Software\Microsoft\Windows\CurrentVersion\Media Center\MediaFolders\Video", "CurrentUser")
            For Each strFolder In alFolders
                strFolders = strFolders & strFolder & "|"
            Next
        End If

        If GetMachineConfigurationString("DVDCopySource-DriveRoots") = 1 Then
            ' WMI DriveType 3 is a local disk and 4 is a network drive. A deviceid such as "D:"
            ' gets "\" appended so it forms a root path.
            Dim objQuery As New SelectQuery("SELECT deviceid FROM win32_logicaldisk where DriveType = 3 or DriveType = 4")

            Dim objSearch As New ManagementObjectSearcher(objQuery)

            Dim objFolder As ManagementObject

            For Each objFolder In objSearch.Get
                strFolders = strFolders & objFolder.Properties("deviceid").Value & "\|"
            Next
        End If



        ' strFolders starts as Nothing, and VB treats Nothing as equal to "", so no entries return
        ' "". Otherwise Mid drops only the trailing "|".
        If strFolders <> "" Then
            Return Mid(strFolders, 1, Len(strFolders) - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' An empty start directory lists drive roots. Any other value lists only its immediate
    ''' subdirectories, and GetDirectories throws if the path does not exist. Every entry ends in
    ''' "\", so "C:\Movies" yields entries like "C:\Movies\A\".
    ''' </summary>
    Function SubDirectories(ByVal strStartDirectory As String) As String
        Dim strFolders As String

        If strStartDirectory = "" Then
            Dim objQuery As New SelectQuery("SELECT deviceid FROM win32_logicaldisk where DriveType = 3 or DriveType = 4")

            Dim objSearch As New ManagementObjectSearcher(objQuery)

            Dim objFolder As ManagementObject

            For Each objFolder In objSearch.Get
                strFolders = strFolders & objFolder.Properties("deviceid").Value & "\|"
            Next
        Else
            Dim aryDirectories() As String = Directory.GetDirectories(strStartDirectory)

            Dim strItem As String
            For Each strItem In aryDirectories
                strFolders = strFolders & strItem & "\|"
            Next

        End If


        If strFolders <> "" Then
            Return Mid(strFolders, 1, Len(strFolders) - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Writes four files to the Covers folder, named by the guid: the original, a "tmb" thumbnail,
    ''' and "onl" and "out" thumbnails with a badge. All three thumbnails use the same size.
    ''' </summary>
    Private Shared Sub SaveTitleImages(ByVal strGuid As String, ByVal imgImage As System.Drawing.Image)
        Dim strImagePath As String
        strImagePath = strGuid + ".jpg"
        Dim strThumbImagePath As String
        strThumbImagePath = "tmb" + strGuid + ".jpg"
        Dim strOnlineImagePath As String
        strOnlineImagePath = "onl" + strGuid + ".jpg"
        Dim strOutImagePath As String
        strOutImagePath = "out" + strGuid + ".jpg"

        imgImage.Save(GetDatabasePath() & "Covers/" & strImagePath, System.Drawing.Imaging.ImageFormat.Jpeg)

        Dim thumbWidth As Integer = 1
        Dim thumbHeight As Integer = 1
        Dim origWidth As Integer = imgImage.Width
        Dim origHeight As Integer = imgImage.Height

        ' Fits the image inside a 100x140 box and keeps its aspect ratio. For 800x600, 8 > 4.29
        ' gives 100x75. For 400x700, 4 < 5 gives 80x140. Assigning to Integer rounds the scaled
        ' side.
        If origWidth / 100 > origHeight / 140 Then
            thumbWidth = 100
            thumbHeight = origHeight * (100 / origWidth)
        Else
            thumbWidth = origWidth * (140 / origHeight)
            thumbHeight = 140
        End If

        ' The Bitmap constructor already scales the image. The bicubic redraw then repaints the
        ' same area at higher quality.
        Dim thumb As New Bitmap(imgImage, thumbWidth, thumbHeight)
        Dim g As Graphics = Graphics.FromImage(thumb)
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g.DrawImage(imgImage, 0, 0, thumbWidth, thumbHeight)
        g.Dispose()

        thumb.Save(GetDatabasePath() & "Covers/" & strThumbImagePath, System.Drawing.Imaging.ImageFormat.Jpeg)
        thumb.Dispose()

        ' create online image
        Dim thumbOnline As New Bitmap(imgImage, thumbWidth, thumbHeight)
        Dim g1 As Graphics = Graphics.FromImage(thumbOnline)

        g1.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g1.DrawImage(imgImage, 0, 0, thumbWidth, thumbHeight)
        Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Online.png")
            ' The 56x56 badge sits at the top-right corner. A thumbnail narrower than 56 pixels
            ' pushes it partly off the left edge.
            g1.DrawImage(imgBadge, thumbWidth - 56, 0, 56, 56)
        End Using
        g1.Dispose()

        thumbOnline.Save(GetDatabasePath() & "Covers/" & strOnlineImagePath, System.Drawing.Imaging.ImageFormat.Jpeg)
        thumbOnline.Dispose()

        ' create out image
        Dim thumbOut As New Bitmap(imgImage, thumbWidth, thumbHeight)
        Dim g2 As Graphics = Graphics.FromImage(thumbOut)

        g2.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g2.DrawImage(imgImage, 0, 0, thumbWidth, thumbHeight)
        Using imgBadge As System.Drawing.Image = System.Drawing.Image.FromFile(GetInstallPath() & "Images/Out.png")
            g2.DrawImage(imgBadge, thumbWidth - 56, 0, 56, 56)
        End Using
        g2.Dispose()

        thumbOut.Save(GetDatabasePath() & "Covers/" & strOutImagePath, System.Drawing.Imaging.ImageFormat.Jpeg)
        thumbOut.Dispose()
    End Sub
    ''' <summary>
    ''' Moves a title to position 1 and keeps positions 1 to 3. It returns the guids of the rows it
    ''' deletes, joined with "|". With A1, B2, C3 and existing title B: C shifts to 2, B is set to
    ''' 10, and the increment gives A2, C3, B11. A new B row is then inserted at 1, and the old B
    ''' row at 11 is returned and deleted.
    ''' </summary>
    Public Function GetUnregistrerShortcuts(ByVal intTitle As Integer, ByVal strTitleGuid As String) As String
        Dim mycn As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & GetDatabasePath() & "mymovies.mdb;")
        mycn.Open()

        Dim cmd As System.Data.OleDb.OleDbCommand
        cmd = mycn.CreateCommand()

        ' close the gap behind the title
        cmd.CommandText = "UPDATE tblStartMenu SET intPosition = (intPosition - 1) WHERE intPosition > (SELECT intPosition FROM tblStartMenu WHERE intTitle = " & intTitle & ")"
        ' If the title has no row, the subquery yields no value, so no positions shift.
        cmd.ExecuteNonQuery()

        ' move the title to 10
        cmd.CommandText = "UPDATE tblStartMenu SET intPosition = 10 WHERE intTitle = " & intTitle
        cmd.ExecuteNonQuery()

        ' increment all the titles
        cmd.CommandText = "UPDATE tblStartMenu SET intPosition = (intPosition + 1)"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "INSERT INTO tblStartMenu (intTitle, nvcGuid, intPosition) VALUES (" & intTitle & ", ?, 1)"
        ' OleDb binds "?" by position. Nothing is stored as an empty string.
        cmd.Parameters.Add("@nvcGuid", OleDbType.VarWChar).Value = If(strTitleGuid, "")
        cmd.ExecuteNonQuery()
        cmd.Parameters.Clear()

        cmd.CommandText = "SELECT nvcGuid FROM tblStartMenu WHERE intPosition > 3"
        Dim dr As System.Data.OleDb.OleDbDataReader
        dr = cmd.ExecuteReader()

        Dim strTitleShortcuts As String = ""
        Dim strTitleGuidUnregister As String
        While dr.Read()
            strTitleGuidUnregister = dr.GetValue(0)
            strTitleShortcuts = strTitleShortcuts & strTitleGuidUnregister & "|"
        End While
        dr.Close()

        cmd.CommandText = "DELETE FROM tblStartMenu WHERE intPosition > 3"
        cmd.ExecuteNonQuery()

        mycn.Close()

        If strTitleShortcuts <> "" Then
            Return Mid(strTitleShortcuts, 1, Len(strTitleShortcuts) - 1)
        Else
            Return ""
        End If
    End Function

    Partial Private Class AddTitleThreadArguments
        ''' <summary>
        ''' Holds one job's inputs and status. A new instance starts not finished and not failed,
        ''' with an empty description, an empty folder and disc number 0.
        ''' </summary>
        Public bolFinished As Boolean = False
        Public bolFailed As Boolean = False
        Public strProcessDescription As String = ""
        Public objDataProvider As Object
        Public strIdentifier As String
        Public bolOnline As Boolean
        Public strFolder As String = ""
        Public intDiscNumber As Integer = 0
    End Class
End Class
