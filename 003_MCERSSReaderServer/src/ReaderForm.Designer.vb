Imports System.ComponentModel

Partial Public Class ReaderForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents FeedLabel As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents lblItem As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.FeedLabel = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me.lblItem = New System.Windows.Forms.Label
		Me.Label6 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'FeedLabel
		'
		Me.FeedLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FeedLabel.Location = New System.Drawing.Point(48, 8)
		Me.FeedLabel.Name = "lblFeed"
		Me.FeedLabel.Size = New System.Drawing.Size(240, 16)
		Me.FeedLabel.TabIndex = 3
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.Location = New System.Drawing.Point(8, 8)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(30, 13)
		Me.Label4.TabIndex = 2
		Me.Label4.Text = "Feed:"
		'
		'lblItem
		'
		Me.lblItem.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblItem.Location = New System.Drawing.Point(48, 24)
		Me.lblItem.Name = "lblItem"
		Me.lblItem.Size = New System.Drawing.Size(240, 16)
		Me.lblItem.TabIndex = 5
		'
		'Label6
		'
		Me.Label6.AutoSize = True
		Me.Label6.Location = New System.Drawing.Point(8, 24)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(26, 13)
		Me.Label6.TabIndex = 4
		Me.Label6.Text = "Item:"
		'
		'ReaderForm
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(292, 46)
		Me.ControlBox = False
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblItem, Me.Label6, Me.FeedLabel, Me.Label4})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Name = "f"
		Me.ShowInTaskbar = False
		Me.Text = ""
		Me.ResumeLayout(False)

	End Sub

End Class
