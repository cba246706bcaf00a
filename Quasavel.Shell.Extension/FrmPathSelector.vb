Public Class FrmPathSelector
    Public ReadOnly Property SelectedPath As String
        Get
            Return PathListBox.SelectedItem
        End Get
    End Property
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click, PathListBox.DoubleClick
        DialogResult = DialogResult.OK
        Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
    Public Sub New(ByVal Paths As String())
        InitializeComponent()
        Me.SetIcon
        OK_Button.Text = My.Resources.Resources.OK
        Cancel_Button.Text = My.Resources.Resources.Cancel

        Text = My.Resources.ShellExtension.PathSelector
        PathListBox.Items.AddRange(Paths)
    End Sub
End Class
