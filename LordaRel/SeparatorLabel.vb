''' <summary>
''' Shows a caption (TextLabel) with a second label, SLabel, to its right, running 3 pixels past the
''' caption's right edge to 3 pixels short of the control's right edge and sitting at half the
''' caption's height. The control's height always follows the caption's. Text is re-exposed to the
''' designer and copied into the caption, which fires the layout handler.
''' </summary>
Public Class SeparatorLabel

    Private Sub TextLabel_SizeChanged(sender As Object, e As System.EventArgs) Handles TextLabel.SizeChanged
        ' Example: control width 200 and caption width 50 give SLabel Left 53 and Width 144, so it
        ' ends at 197.
        SLabel.Left = TextLabel.Width + 3
        SLabel.Width = Me.Width - TextLabel.Width - 6
        Me.Height = TextLabel.Height
        SLabel.Top = CInt(Me.Height / 2 - 1)
    End Sub

    Private Sub SeparatorLabel_SizeChanged(sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        SLabel.Width = Me.Width - TextLabel.Width - 6
        ' The check avoids a redundant resize once the heights already match.
        If Me.Height <> TextLabel.Height Then Me.Height = TextLabel.Height
    End Sub

    Private Sub SeparatorLabel_TextChanged(sender As Object, e As EventArgs) Handles Me.TextChanged
        TextLabel.Text = Me.Text
    End Sub

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    <System.ComponentModel.Browsable(True)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            MyBase.Text = value
        End Set
    End Property

End Class
