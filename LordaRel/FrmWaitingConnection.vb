' Shows a waiting window whose title and tip are built from resource strings, with an offline-mode
' button shown only when the constructor's SupportOffline argument is True. The window refuses to
' be closed by the user until the Launched property is True. The offline button asks the IPC
' service channel to cancel its update.
Imports Quasavel
Public Class FrmWaitingConnection

    Public Sub New(ByVal SupportOffline As Boolean)
        InitializeComponent()
        Me.Text = Resource.My.Resources.UI.WaitingConnectTitle
        Me.TipLabel.Text = String.Format(Resource.My.Resources.UI.WaitingConnectTip, Resource.My.Resources.UI.FrmAppListTitle)
        Me.Text = String.Format(Resource.My.Resources.UI.WaitingConnectTitle, Resource.My.Resources.UI.FrmAppListTitle)
        Me.SetIcon()
        Me.LaunchOfflineModeButton.Visible = SupportOffline
    End Sub
    Public Property Launched As Boolean
    Private Sub FrmWaitingConnection_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = Windows.Forms.CloseReason.UserClosing Then
            ' Only closes with CloseReason.UserClosing are vetoed; other reasons, such as Windows
            ' shutdown, are never cancelled here.
            e.Cancel = Not Me.Launched
        End If
    End Sub

    Private Sub LaunchOfflineModeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LaunchOfflineModeButton.Click
        Try
            Dim ServiceChannel = IPCCore.Channel.GetServiceChannel()
            If Not ServiceChannel Is Nothing Then
                ServiceChannel.OnCancelUpdate()
            End If
            ' The button is disabled only after the cancel call returns without throwing; any
            ' exception is swallowed and leaves the button enabled for another try.
            LaunchOfflineModeButton.Enabled = False
        Catch
        End Try
    End Sub
End Class
