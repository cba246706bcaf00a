' Dialog that lets the user choose a server or local app list, asks whether to start with Windows,
' then passes both choices with the current process id to OnVirtualDiskLogin on the channel from
' GetChannel. The dialog closes with OK only when a sign-in call returns without throwing; any
' other outcome leaves it open.
Imports Quasavel.IPCCore
Imports Quasavel.IPCCore.Channel

Public Class FrmSelectAppShortCutType

    ''' <summary>
    ''' True when the network option is checked; it picks AppListType.ServerList over LocalList.
    ''' </summary>
    ReadOnly Property UsingNetworkSetting As Boolean
        Get
            Return NetworkRadioButton.Checked
        End Get
    End Property

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Asked on every OK click, before the list type is read; only a Yes answer gives True.
        Dim isStartWithWindows = [Module].MsgBox(My.Resources.UI.StartWithWindows, MsgBoxStyle.YesNo) = MsgBoxResult.Yes
        Dim listType As AppListType
        If UsingNetworkSetting Then
            listType = AppListType.ServerList
        Else
            listType = AppListType.LocalList
        End If
        Dim pid = Process.GetCurrentProcess().Id

        Try
            Dim ipcChannel = GetChannel()

            Try
                ipcChannel.OnVirtualDiskLogin(pid, isStartWithWindows, listType)

            Catch ex As UnauthorizedAccessException
                ' Access refused: show the web login and, only if it returns OK, retry the sign-in
                ' once; an exception from the retry reaches the outer handler. A cancelled login
                ' returns, leaving the dialog open as other failures do.
                Using frmLogin As New FrmWebLogin()
                    If frmLogin.ShowDialog() = DialogResult.OK Then
                        ipcChannel.OnVirtualDiskLogin(pid, isStartWithWindows, listType)
                    Else
                        Return
                    End If
                End Using
            Catch ex As Exception
                ' Any other failure returns silently, with no DialogResult set.
                Return
            End Try
        Catch ex As Exception
            ' Catches failures from GetChannel and from the retry after web login.
            Return
        End Try

        ' Only reached after a sign-in call has succeeded.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        ' Localized texts are set after InitializeComponent so they replace the designer defaults.
        Me.Text = My.Resources.UI.SelectAppShortCutType
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Me.SetIcon()
        OK_Button.Text = My.Resources.Resources.OK
        Cancel_Button.Text = My.Resources.Resources.Cancel
        NetworkRadioButton.Text = My.Resources.UI.Network
        LocalRadioButton.Text = My.Resources.UI.Local
        NetworkLabel.Text = My.Resources.UI.NetworkLabel
        LocalLabel.Text = My.Resources.UI.LocalLabel
    End Sub
End Class
