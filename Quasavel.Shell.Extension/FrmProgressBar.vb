Public Class FrmProgressBar
    Public Property CanClose As Boolean
    Public Property ProgressBarStyle As ProgressBarStyle
        Get
            Return Progress.Style
        End Get
        Set(value As ProgressBarStyle)
            Progress.Style = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return DescriptionLabel.Text
        End Get
        Set(value As String)
            DescriptionLabel.Text = value
        End Set
    End Property
    Private Sub FrmProgressBar_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = Not CanClose AndAlso e.CloseReason = CloseReason.UserClosing
    End Sub
End Class
