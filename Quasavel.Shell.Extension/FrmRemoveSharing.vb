Public Class FrmRemoveSharing
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            If MsgBox(My.Resources.ShellExtension.ConfirmRemoveSharing, MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Dim Item As ListViewItem
                For Each Item In RemoveSharingListView.Items
                    If Item.Checked Then
                        ChannelHelper.RemoveSharing(Item.Text, Item.SubItems(1).Text, Item.SubItems(2).Text)
                    End If
                Next
                Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Close()
    End Sub
    Private Sub RemoveSharingListView_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles RemoveSharingListView.ItemCheck
        If RemoveSharingListView.Items(e.Index).ForeColor = Color.Gray Then
            MsgBox(My.Resources.ShellExtension.CantRemovePhysicalSharing, MsgBoxStyle.Information)
            e.NewValue = CheckState.Unchecked
        End If
    End Sub
    Friend Sub New(ByVal Infos As ChannelHelper.RemovableSharingPathInfo())
        InitializeComponent()
        Me.SetIcon
        OK_Button.Text = My.Resources.Resources.OK
        Cancel_Button.Text = My.Resources.Resources.Cancel
        ColumnHeader1.Text = My.Resources.ShellExtension.LocalPath
        ColumnHeader2.Text = My.Resources.ShellExtension.Account
        ColumnHeader3.Text = My.Resources.ShellExtension.Space
        ColumnHeader4.Text = My.Resources.ShellExtension.SharingPath
        Me.Text = My.Resources.ShellExtension.RemoveSharing
        Dim Item As ListViewItem
        For Each info As ChannelHelper.RemovableSharingPathInfo In Infos
            Item = New ListViewItem(New String() {info.Path, info.UserName, info.Space, info.SharePath})
            If info.Removable Then
                Item.Checked = True
            Else
                Item.ForeColor = Color.Gray
            End If
            RemoveSharingListView.Items.Add(Item)
        Next
    End Sub
End Class
