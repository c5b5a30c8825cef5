''' <summary>
''' Edits a feed: its title, address, message type, minutes between reads (MsgTTL) and days its
''' articles are kept (MsgLifeTime). OK or Cancel.
''' </summary>
Public Class FeedEditDialog
    Inherits Form

    Private ReadOnly txtTitle As New TextBox
    Private ReadOnly txtUrl As New TextBox
    ''' <summary>
    ''' Message types can be 0 to 9.
    ''' </summary>
    Private ReadOnly numType As New NumericUpDown With {.Maximum = 9}
    ''' <summary>
    ''' The range is 0 to 10080 minutes, which is 7 × 24 × 60. The default of 60 matches
    ''' FeedEntry.MsgTTL.
    ''' </summary>
    Private ReadOnly numTTL As New NumericUpDown With {.Maximum = 10080, .Value = 60}
    ''' <summary>
    ''' The range is 0 to 3650 days. The default of 7 matches FeedEntry.MsgLifeTime.
    ''' </summary>
    Private ReadOnly numLifeTime As New NumericUpDown With {.Maximum = 3650, .Value = 7}
    ''' <summary>
    ''' OK and Cancel close the modal dialog with their DialogResult, and the caller then reads the
    ''' properties below.
    ''' </summary>
    Private ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        MyBase.New()
        Me.Text = "Feed"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ClientSize = New Size(360, 190)
        SystemHelper.LayoutDialog(Me, 8, btnOK, btnCancel, "Title", txtTitle, "Address", txtUrl, "Message type", numType, "Minutes between reads", numTTL, "Days kept", numLifeTime)
    End Sub

    Public Property Title() As String
        Get
            Return txtTitle.Text
        End Get
        Set(ByVal value As String)
            txtTitle.Text = value
        End Set
    End Property

    Public Property Url() As String
        Get
            Return txtUrl.Text
        End Get
        Set(ByVal value As String)
            txtUrl.Text = value
        End Set
    End Property

    Public Property MsgType() As Integer
        Get
            Return CInt(numType.Value)
        End Get
        Set(ByVal value As Integer)
            ' NumericUpDown throws ArgumentOutOfRangeException for a value outside Minimum to
            ' Maximum, so a stored type of 12 or a negative value fails here.
            numType.Value = value
        End Set
    End Property

    Public Property MsgTTL() As Integer
        Get
            ' The control has no decimal places by default, so CInt receives a whole number.
            Return CInt(numTTL.Value)
        End Get
        Set(ByVal value As Integer)
            ' The same range rule applies here: a stored value of 20000 minutes is above 10080 and
            ' throws.
            numTTL.Value = value
        End Set
    End Property

    Public Property MsgLifeTime() As Integer
        Get
            Return CInt(numLifeTime.Value)
        End Get
        Set(ByVal value As Integer)
            ' Setting a value above 3650 or below 0 throws.
            numLifeTime.Value = value
        End Set
    End Property

End Class
