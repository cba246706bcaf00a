' Lists the computers that a service returns over an IPC channel and, after confirmation, asks
' that service to move the machine or this computer to the chosen space. The load handler fills
' the list, and the OK handler makes the move calls on a fresh channel. The dialog ends with OK
' only when a move call returns without throwing; a missing channel or a cancel ends it with No.
Imports Quasavel.IPCCore
Imports System.Windows.Forms

Public Class FrmInitSelectSpace
    ''' <summary>
    ''' The current process id goes with every channel call, identifying the caller to the service.
    ''' </summary>
    Private ReadOnly ProcessId As Integer = Diagnostics.Process.GetCurrentProcess.Id

    Public Sub New()

        InitializeComponent()

        Me.Text = My.Resources.UI.TransformSpace
        Label1.Text = My.Resources.UI.PleaseSelectTransformSpace
        OK_Button.Text = My.Resources.OK
        Cancel_Button.Text = My.Resources.Cancel

        Me.SetIcon()
    End Sub

    Private Sub FrmInitSelectSpace_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim ipcChannel As Channel
        Try
            ipcChannel = Channel.GetChannel
        Catch
            Me.DialogResult = Windows.Forms.DialogResult.No
            Me.Close()
            Return
        End Try

        Dim Computers As String() = {}
        Try
            ' If this call is unauthorized, the web login runs once and the call is retried a
            ' single time; a second failure is not caught here.
            Computers = ipcChannel.OnGetComputers(ProcessId)
        Catch ex As UnauthorizedAccessException
            Using frmLogin As New FrmWebLogin
                If frmLogin.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Computers = ipcChannel.OnGetComputers(ProcessId)
                Else
                    ' A declined login closes the form without filling the list or setting a
                    ' DialogResult here.
                    Me.Close()
                    Return
                End If
            End Using
        Catch ex As Exception
            Throw
        End Try
        SpaceListBox.Items.AddRange(Computers)
        ' An empty list has no first space to select.
        If Computers.Length > 0 Then SpaceListBox.SelectedIndex = 0
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.No
        Me.Close()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim MoveRequested As Boolean = False
        If MsgBox(String.Format(My.Resources.UI.ConfirmTransform, Me.SpaceListBox.SelectedItem), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Try
                Dim ServiceChannel As Channel = Channel.GetChannel
                Dim MachineComputers As Integer = ServiceChannel.OnGetMachineComputers(ProcessId, Me.SpaceListBox.SelectedItem)
                ' A count of exactly 1 skips the second question and moves the whole machine.
                If MachineComputers = 1 Then
                    ServiceChannel.OnMoveMachine(ProcessId, Me.SpaceListBox.SelectedItem)
                    MoveRequested = True
                Else
                    ' Yes moves the whole machine, No moves only this computer, and Cancel
                    ' requests nothing, so MoveRequested stays False.
                    Select Case MsgBox(My.Resources.UI.ConfirmTransformAllSpace, MsgBoxStyle.YesNoCancel)
                        Case MsgBoxResult.Yes
                            ServiceChannel.OnMoveMachine(ProcessId, Me.SpaceListBox.SelectedItem)
                            MoveRequested = True
                        Case MsgBoxResult.No
                            ServiceChannel.OnMoveComputer(ProcessId, Me.SpaceListBox.SelectedItem)
                            MoveRequested = True
                    End Select
                End If
            Catch ex As Exception
                ' A failed call is only reported, so the dialog ends with No instead of OK.
                MsgBox(ex.ToString)
            End Try
        End If

        If MoveRequested Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            Me.DialogResult = Windows.Forms.DialogResult.No
        End If
    End Sub
End Class
