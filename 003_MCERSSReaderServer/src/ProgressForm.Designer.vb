<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.EnclosureLabel = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.ProgressGauge = New System.Windows.Forms.ProgressBar
        Me.lblSpeed = New System.Windows.Forms.Label
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'EnclosureLabel
        '
        Me.EnclosureLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EnclosureLabel.Location = New System.Drawing.Point(72, 8)
        Me.EnclosureLabel.Name = "lblEnclosure"
        Me.EnclosureLabel.Size = New System.Drawing.Size(216, 16)
        Me.EnclosureLabel.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(55, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Processing"
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(8, 24)
        Me.StatusLabel.Name = "Label6"
        Me.StatusLabel.Size = New System.Drawing.Size(49, 13)
        Me.StatusLabel.TabIndex = 4
        Me.StatusLabel.Text = "Label3"
        '
        'ProgressGauge
        '
        Me.ProgressGauge.Location = New System.Drawing.Point(72, 24)
        Me.ProgressGauge.Maximum = 1
        Me.ProgressGauge.Name = "gauProgress"
        Me.ProgressGauge.Size = New System.Drawing.Size(210, 16)
        Me.ProgressGauge.Step = 1
        Me.ProgressGauge.TabIndex = 5
        '
        'lblSpeed
        '
        Me.lblSpeed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpeed.Location = New System.Drawing.Point(72, 40)
        Me.lblSpeed.Name = "lblSpeed"
        Me.lblSpeed.Size = New System.Drawing.Size(216, 16)
        Me.lblSpeed.TabIndex = 7
        '
        'HeaderLabel
        '
        Me.HeaderLabel.AutoSize = True
        Me.HeaderLabel.Location = New System.Drawing.Point(8, 40)
        Me.HeaderLabel.Name = "Label2"
        Me.HeaderLabel.Size = New System.Drawing.Size(37, 13)
        Me.HeaderLabel.TabIndex = 6
        Me.HeaderLabel.Text = "Label2"
        '
        'ProgressForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 60)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSpeed, Me.HeaderLabel, Me.ProgressGauge, Me.StatusLabel, Me.EnclosureLabel, Me.Label4})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "counterFrm"
        Me.ShowInTaskbar = False
        Me.Text = "Time remaining"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents ProgressGauge As System.Windows.Forms.ProgressBar
    Friend WithEvents lblSpeed As System.Windows.Forms.Label
    Friend WithEvents EnclosureLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
End Class
