
''' <summary>
''' Modal prompt for one line of text. Reason sets the explanation shown above the box.
''' </summary>
Public Class FrmInputBox

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Me.SetIcon()

        OK_Button.Text = My.Resources.OK
        Cancel_Button.Text = My.Resources.Cancel
        ' Text is the input box here; the window caption is the base Form's Text.
        MyBase.Text = My.Resources.UI.InputBoxText
    End Sub

    ' 處理按一下 [確定] 按鈕時的動作。
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Overloads Property Reason() As String
        Get
            Return Me.ReasonLabel.Text
        End Get
        Set(ByVal value As String)
            Me.ReasonLabel.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Text reads and writes the input box, not the window caption. Mono's Form constructor reads
    ''' Text for the caption before InitializeComponent has made the box: that read gets Nothing.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return Me.TextBox?.Text
        End Get
        Set(ByVal value As String)
            Me.TextBox.Text = value
        End Set
    End Property
End Class
