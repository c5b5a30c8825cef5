''' <summary>
''' The program's name and version.
''' </summary>
Public Class AboutDialog
    Inherits Form

    Private ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(200, 56)}

    Public Sub New()
        MyBase.New()
        Me.Text = "About MCERS RSS Reader"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ClientSize = New Size(290, 90)
        ' The version comes from the running assembly and shows as four dot-separated numbers,
        ' such as 1.0.0.0.
        Me.Controls.Add(New Label With {.Text = "MCERS RSS Reader " & Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString(), .Location = New Point(8, 16), .Size = New Size(270, 20)})
        Me.Controls.Add(btnOK)
        Me.AcceptButton = btnOK
    End Sub

End Class
