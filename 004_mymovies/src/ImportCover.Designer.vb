Partial Class ImportCover
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSelectFile As System.Windows.Forms.Button
    Friend WithEvents lblSearch As System.Windows.Forms.Label
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents picCover As System.Windows.Forms.PictureBox
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnSelectFile = New System.Windows.Forms.Button
        Me.lblSearch = New System.Windows.Forms.Label
        Me.txtSearch = New System.Windows.Forms.TextBox
        Me.picCover = New System.Windows.Forms.PictureBox
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'btnSelectFile
        '
        Me.btnSelectFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSelectFile.Location = New System.Drawing.Point(8, 8)
        Me.btnSelectFile.Name = "btnSelectFile"
        Me.btnSelectFile.Size = New System.Drawing.Size(120, 23)
        Me.btnSelectFile.TabIndex = 0
        Me.btnSelectFile.Text = "Select Cover"
        '
        'lblSearch
        '
        Me.lblSearch.Location = New System.Drawing.Point(8, 40)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Size = New System.Drawing.Size(120, 16)
        Me.lblSearch.TabIndex = 1
        Me.lblSearch.Text = "Search"
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(8, 56)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(120, 20)
        Me.txtSearch.TabIndex = 2
        Me.txtSearch.Text = ""
        '
        'picCover
        '
        Me.picCover.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picCover.Location = New System.Drawing.Point(136, 8)
        Me.picCover.Name = "picCover"
        Me.picCover.Size = New System.Drawing.Size(120, 168)
        Me.picCover.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picCover.TabIndex = 3
        Me.picCover.TabStop = False
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(8, 184)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(88, 184)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'dlgOpenFile
        '
        Me.dlgOpenFile.Filter = "Images|*.jpg;*.jpeg;*.png;*.gif;*.bmp"
        '
        'ImportCover
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(236, Byte), CType(240, Byte), CType(245, Byte))
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(264, 214)
        Me.Controls.Add(Me.btnSelectFile)
        Me.Controls.Add(Me.lblSearch)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.picCover)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "ImportCover"
        Me.Text = "Import Cover"
        Me.ResumeLayout(False)

    End Sub

End Class
