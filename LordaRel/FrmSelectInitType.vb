' Lets the user choose between three setup options: no initialization, move, or initialize. The
' chosen option and the checkbox state are exposed through read-only properties, which the caller
' reads after the dialog closes. Choosing Move opens a nested FrmInitSelectSpace dialog, and that
' dialog must be confirmed before this form returns OK. Each radio-button change enables OK, and
' only the Init option enables the checkbox. The labels and pictures describing each option also
' select its radio button when clicked.
Imports Res = LordaRel.My.Resources

Public Class FrmSelectInitType
    ''' <summary>
    ''' Returns the checkbox value even while the checkbox is disabled, so a value left checked can
    ''' still be seen after the user switches to another option.
    ''' </summary>
    Public ReadOnly Property BrowserShareHelp As Boolean
        Get
            Return BrowserShareHelpCheckBox.Checked
        End Get
    End Property

    ''' <summary>
    ''' The radio buttons are tested in order, and Init is the fallback when neither of the other
    ''' two is checked.
    ''' </summary>
    Public ReadOnly Property SelectedInitType As InitType
        Get
            If NoInitRadioButton.Checked Then Return InitType.NoInit
            If MoveRadioButton.Checked Then Return InitType.Move
            Return InitType.Init
        End Get
    End Property

    Enum InitType
        NoInit
        Move
        Init
    End Enum
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' If the nested dialog is not confirmed with OK, Exit Sub leaves this form open with no
        ' DialogResult set.
        If SelectedInitType = InitType.Move Then
            Using SelectSpace As New FrmInitSelectSpace
                If Not SelectSpace.ShowDialog = DialogResult.OK Then Exit Sub
            End Using
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles both Move and NoInit; the checkbox applies only to Init, so it is disabled here.
    ''' </summary>
    Private Sub MoveRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveRadioButton.CheckedChanged, NoInitRadioButton.CheckedChanged
        OK_Button.Enabled = True
        BrowserShareHelpCheckBox.Enabled = False
    End Sub

    Private Sub InitRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InitRadioButton.CheckedChanged
        OK_Button.Enabled = True
        BrowserShareHelpCheckBox.Enabled = True
    End Sub

    Private Sub Move_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveLabel.Click, MovePictureBox.Click
        MoveRadioButton.Checked = True
    End Sub

    Private Sub Init_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InitLabel.Click, InitPictureBox.Click
        InitRadioButton.Checked = True
    End Sub

    Public Sub New()
        InitializeComponent()
        Me.SetIcon()
        OK_Button.Text = Res.Resources.OK
        Cancel_Button.Text = Res.Resources.Cancel

        ' Builds the bold font from the form's current font, so only the style changes.
        MoveRadioButton.Font = New Font(Me.Font, FontStyle.Bold)
        MoveRadioButton.Text = Res.UI.MoveSetting
        MoveLabel.Text = Res.UI.MoveSettingTip

        InitRadioButton.Font = New Font(Me.Font, FontStyle.Bold)
        InitRadioButton.Text = Res.UI.InitSetting
        InitLabel.Text = Res.UI.InitSettingTip

        BrowserShareHelpCheckBox.Text = Res.UI.BrowserHelp
        Me.Text = Res.UI.SelectInitTypeText

        NoInitRadioButton.Text = Res.UI.NoInit
        NoInitRadioButton.Font = New Font(Me.Font, FontStyle.Bold)
        NoInitLabel.Text = Res.UI.NoInitTip
    End Sub

    ''' <summary>
    ''' Lets a click on the description text select the option, as Move_Click and Init_Click do for
    ''' their options.
    ''' </summary>
    Private Sub NoInitLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoInitLabel.Click
        NoInitRadioButton.Checked = True
    End Sub
End Class
