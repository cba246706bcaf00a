' Lists, for the selected file paths, which accounts share each file, grouped by file, and lets
' the user open or copy one entry's web address. The public constructor fetches the sharing
' records and groups them by path. It sorts the paths, then adds one ListView group per path, with
' one row per record showing account, space and sharing path. The open and copy handlers build the
' address from the first and third columns of the single selected row, so the column order set in
' the private constructor must stay as it is.
Imports Quasavel.Web

Public Class FilesPropertySheetControl
    Private Sub New()
        '這個呼叫是 Windows Form 設計工具所需的。
        InitializeComponent()

        '在 InitializeComponent() 呼叫之後加入任何初始設定。
        FileSharingGroupBox.Text = My.Resources.ShellExtension.SharingPath
        FileListView.Columns(0).Text = My.Resources.ShellExtension.Account
        FileListView.Columns(1).Text = My.Resources.ShellExtension.Space
        FileListView.Columns(2).Text = My.Resources.ShellExtension.SharingPath
    End Sub

    Public Sub New(ByVal Paths As String())
        '這個呼叫是 Windows Form 設計工具所需的。
        Me.New()

        '在 InitializeComponent() 呼叫之後加入任何初始設定。
        Dim AllRemovableSharingPathInfo = SharingList(Paths)
        ' Keys are compared ordinally and ignore case, so "C:\A.txt" and "c:\a.txt" share one
        ' bucket. The spelling seen first becomes the key kept in SharingSortPath.
        Dim SharingPathDictionary As New Dictionary(Of String, List(Of RemovableSharingPathInfo))(System.StringComparer.OrdinalIgnoreCase)
        Dim SharingSortPath As New List(Of String)
        For Each PathInfo In AllRemovableSharingPathInfo
            If Not (SharingPathDictionary.ContainsKey(PathInfo.Path)) Then
                SharingPathDictionary(PathInfo.Path) = New List(Of RemovableSharingPathInfo)
                SharingSortPath.Add(PathInfo.Path)
            End If

            SharingPathDictionary(PathInfo.Path).Add(PathInfo)
        Next
        SharingSortPath.Sort()

        For Each Path As String In SharingSortPath
            ' The group header is only the file name, so files with the same name in different
            ' folders get separate groups with identical headers.
            Dim ListViewGroup As New ListViewGroup(My.Computer.FileSystem.GetName(SharingPathDictionary(Path).Item(0).Path))
            FileListView.Groups.Add(ListViewGroup)

            For Each PathInfo In SharingPathDictionary(Path)
                Dim FileListViewItem As New ListViewItem(PathInfo.UserName)
                FileListViewItem.SubItems.Add(PathInfo.Space)
                FileListViewItem.SubItems.Add(PathInfo.SharePath)
                FileListViewItem.Group = ListViewGroup
                FileListView.Items.Add(FileListViewItem)
            Next
        Next
    End Sub

    ''' <summary>
    ''' This one handler serves both double-click and the Open menu item, and it does nothing unless
    ''' exactly one row is selected.
    ''' </summary>
    Private Sub FileListView_DoubleClick(sender As Object, e As EventArgs) Handles FileListView.DoubleClick, OpenBrowserToolStripMenuItem.Click
        If FileListView.SelectedItems.Count = 1 Then
            Try
                Dim SelectedItem As ListViewItem = FileListView.SelectedItems(0)
                ' Any failure while building or opening the address, for example when no browser
                ' can be started, shows a message instead of throwing.
                System.Diagnostics.Process.Start(HttpUtility2.PathEncode(String.Format("https://www.filesharing.example/{0}/Live/{1}", _
                                                                                       SelectedItem.SubItems(0).Text, _
                                                                                       SelectedItem.SubItems(2).Text)))
            Catch ex As Exception
                MsgBox(My.Resources.ShellExtension.OpenBrwoserFailed, MsgBoxStyle.Information)
            End Try
        End If
    End Sub

    Private Sub CopyUrlToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyUrlToolStripMenuItem.Click
        If FileListView.SelectedItems.Count = 1 Then
            Try
                Dim SelectedItem As ListViewItem = FileListView.SelectedItems(0)
                ' The clipboard is cleared before the address is set. Clipboard errors are caught
                ' and reported the same way.
                My.Computer.Clipboard.Clear()
                My.Computer.Clipboard.SetText(HttpUtility2.PathEncode(String.Format("https://www.filesharing.example/{0}/Live/{1}", _
                                                                                    SelectedItem.SubItems(0).Text, _
                                                                                    SelectedItem.SubItems(2).Text)))
            Catch ex As Exception
                MsgBox(My.Resources.ShellExtension.CopyUrlFailed, MsgBoxStyle.Information)
            End Try
        End If
    End Sub

    Private Sub FileListViewContextMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles FileListViewContextMenuStrip.Opening
        ' Cancelling the menu for zero or several selected rows means its items only run when
        ' exactly one row is selected.
        e.Cancel = If(FileListView.SelectedItems.Count = 1, False, True)
    End Sub
End Class
