' Builds a tree of user roots, space nodes and nested folders from the folders returned for the
' given paths. The user can create and rename folders in it, then press OK to share the paths into
' the chosen folder. GetSpaceInfo turns any selected node into the names of its root and its
' top-level child. Every create, rename and share call sends those names together with the node's
' Tag id. Grey nodes mark folders that cannot be renamed, and the share itself runs on a
' background worker behind a modal marquee dialog whose completion handler closes it.
Imports Quasavel.Shell.Extension.My.Resources
Public Class FrmNewSharing
    ''' <summary>
    ''' Holds the user and space names that GetSpaceInfo derives for a node, set once in the
    ''' constructor and only read afterwards.
    ''' </summary>
    Private Class SpaceInfo
        Public Sub New(ByVal UserName As String, ByVal SpaceName As String)
            _UserName = UserName
            _SpaceName = SpaceName
        End Sub
        Public ReadOnly Property UserName() As String
            Get
                Return _UserName
            End Get
        End Property
        Public ReadOnly Property SpaceName() As String
            Get
                Return _SpaceName
            End Get
        End Property
        Private _UserName As String
        Private _SpaceName As String
    End Class
    ''' <summary>
    ''' Walks parents up to the root, and SpaceNode ends as the node one level below it. For root
    ''' "alice" &gt; space "docs" &gt; "A" &gt; "B", selecting "B" gives ("alice", "docs").
    ''' </summary>
    Private Function GetSpaceInfo(ByVal Node As TreeNode) As Object
        If Node Is Nothing Then Return Nothing
        Dim RootNode As TreeNode = Node
        Dim SpaceNode As TreeNode = Nothing
        While RootNode.Parent IsNot Nothing
            SpaceNode = RootNode
            RootNode = RootNode.Parent
        End While
        ' A selected root, or the placeholder node shown when nothing is available, has no parent,
        ' so the loop never ran and no space can be named.
        If SpaceNode Is Nothing Then Return Nothing
        Return New SpaceInfo(RootNode.Text, SpaceNode.Text)
    End Function
    ''' <summary>
    ''' The array given to the constructor, later passed unchanged to the sharing call.
    ''' </summary>
    Public ReadOnly Property Paths() As String()
        Get
            Return _Paths
        End Get
    End Property
    Private _Paths As String()
    ''' <summary>
    ''' Created in OK_Button_Click and closed in RunWorkerCompleted, so each click gets its own
    ''' dialog.
    ''' </summary>
    Private _FrmProgressBar As FrmProgressBar
    ''' <summary>
    ''' Both checks show the same message: one for no selection, the other for a root or placeholder
    ''' node, where GetSpaceInfo returns Nothing.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If PathTreeView.SelectedNode Is Nothing Then
            MsgBox(ShellExtension.NoSelectedFolder, MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim Info As SpaceInfo = GetSpaceInfo(PathTreeView.SelectedNode)
        If Info Is Nothing Then
            MsgBox(ShellExtension.NoSelectedFolder, MsgBoxStyle.Information)
            Exit Sub
        End If
        _FrmProgressBar = New FrmProgressBar
        _FrmProgressBar.Text = ShellExtension.CreatingShare
        _FrmProgressBar.ProgressBarStyle = ProgressBarStyle.Marquee
        _FrmProgressBar.Description = ShellExtension.CreatingShare
        ' The worker gets the selected folder's id with the names, as it must not read the tree.
        CreateBackgroundWorker.RunWorkerAsync(New Object() {PathTreeView.SelectedNode.Tag, Info.UserName, Info.SpaceName})
        ' ShowDialog blocks here until RunWorkerCompleted closes the dialog, so the dialog is
        ' disposed only after the work has finished.
        _FrmProgressBar.ShowDialog()
        _FrmProgressBar.Dispose()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Uses the folder array as follows: (0) is the id kept in Tag, (1) is the name used as key and
    ''' text of child nodes, (2) holds the child folder arrays, and (3) is the flag for grey. It
    ''' recurses depth-first, and the constructor calls it once for each space node.
    ''' </summary>
    Private Sub AddFolder(ByVal Folder() As Object, ByVal Node As TreeNode)
        Node.Tag = Folder(0)
        ' A grey node is refused by BeforeLabelEdit.
        If Folder(3) Then
            'not have can add sharing.
            Node.ForeColor = Color.Gray
        End If
        For Each Item As Object() In Folder(2)
            ' Image 3 (closed folder) is shown normally and image 2 (open folder) when the node is
            ' selected.
            AddFolder(Item, Node.Nodes.Add(Item(1), Item(1), 3, 2))
        Next
    End Sub
    Public Sub New(ByVal Paths() As String)

        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        OK_Button.Text = ShellExtension.OK
        Cancel_Button.Text = ShellExtension.Cancel
        Text = ShellExtension.NewSharing
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Extensions.SetIcon(Me)
        _Paths = Paths
        ' Image order matters: 0 user, 1 network folder, 2 open folder, 3 closed folder, matching
        ' the indices given to Nodes.Add here and in AddFolder.
        Dim imgs As New ImageList
        imgs.Images.Add(My.Resources.Resources.User)
        imgs.Images.Add(My.Resources.Resources.NetworkFolder16)
        imgs.Images.Add(My.Resources.Resources.FolderOpen)
        imgs.Images.Add(My.Resources.Resources.Folderclosed)
        PathTreeView.BeginUpdate()
        PathTreeView.ImageList = imgs
        ' Roots are keyed by the user name in SpaceFolder(1), so several spaces of one user share
        ' one root; each space node is keyed and labelled by SpaceFolder(4).
        For Each SpaceFolder() As Object In ChannelHelper.GetCanAddSharingFolder(Paths)
            ' A lookup by key finds no node when this user has no root yet, so only the first
            ' space of each user creates and expands the root.
            If PathTreeView.Nodes.Item(DirectCast(SpaceFolder(1), String)) Is Nothing Then
                PathTreeView.Nodes.Add(SpaceFolder(1), SpaceFolder(1), 0).Expand()
            End If
            AddFolder(SpaceFolder, PathTreeView.Nodes.Item(DirectCast(SpaceFolder(1), String)).Nodes.Add(SpaceFolder(4), SpaceFolder(4), 1, 1))
        Next
        ' The placeholder is a root, so GetSpaceInfo gives Nothing for it, and OK or create on it
        ' only shows NoSelectedFolder.
        If PathTreeView.Nodes.Count = 0 Then
            PathTreeView.Nodes.Add(ShellExtension.NoAvailableSharingSpace).ImageIndex = -1
        End If
        PathTreeView.EndUpdate()
    End Sub

    Private Sub PathTreeView_AfterLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles PathTreeView.AfterLabelEdit
        ' A cancelled or unchanged edit gives no label, so there is nothing to rename.
        If e.Label Is Nothing Then Exit Sub
        ' BeforeLabelEdit has already cancelled edits where this would be Nothing.
        Dim Info As SpaceInfo = GetSpaceInfo(PathTreeView.SelectedNode)
        Dim result As IPCCore.Channel.CreateNewFolderEventArgs.ResultType = _
            ChannelHelper.RenameFolder(Info.UserName, Info.SpaceName, e.Node.Tag, e.Label)
        Select Case result
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.FolderNameReapet
                MsgBox(ShellExtension.FolderNameRepeat, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.FolderNameNotAllow
                MsgBox(ShellExtension.FolderNameNotAllow, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.IsPhysicalFolder
                MsgBox(ShellExtension.IsPhysicalFolderCannotCreate, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.NotFoundFolder
                MsgBox(ShellExtension.NotFoundFolder, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.NotFoundSpace
                MsgBox(ShellExtension.NotFoundSpace, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.UnknownError
                MsgBox(ShellExtension.UnknownError, MsgBoxStyle.Information)
        End Select
        ' Any result other than Success cancels the edit, so the node keeps its old text. Success
        ' shows no message.
        e.CancelEdit = result <> IPCCore.Channel.CreateNewFolderEventArgs.ResultType.Success
    End Sub

    ''' <summary>
    ''' Space nodes and folders below them can be edited unless grey. Roots and the placeholder give
    ''' Nothing here and are refused with the same message.
    ''' </summary>
    Private Sub PathTreeView_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles PathTreeView.BeforeLabelEdit
        Dim Info As SpaceInfo = GetSpaceInfo(PathTreeView.SelectedNode)
        If e.Node.ForeColor = Color.Gray OrElse Info Is Nothing Then
            MsgBox(ShellExtension.IsPhysicalFolderCannotEdit, MsgBoxStyle.Information)
            e.CancelEdit = True
        End If
    End Sub

    ''' <summary>
    ''' Adds a child folder under the selected node, with the name chosen by retrying on
    ''' FolderNameReapet.
    ''' </summary>
    Private Sub CreateFolderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateFolderButton.Click
        Dim NewFolderId As Guid = Nothing
        Dim NewName As String
        Dim count As Integer
        If PathTreeView.SelectedNode Is Nothing Then
            MsgBox(ShellExtension.NoSelectedFolder, MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim Info As SpaceInfo = GetSpaceInfo(PathTreeView.SelectedNode)
        If Info Is Nothing Then
            MsgBox(ShellExtension.NoSelectedFolder, MsgBoxStyle.Information)
            Exit Sub
        End If
        NewName = ShellExtension.NewFolder
        Dim ResultState As IPCCore.Channel.CreateNewFolderEventArgs.ResultType = _
            ChannelHelper.CreateNewFolder(Info.UserName, Info.SpaceName, PathTreeView.SelectedNode.Tag, NewName, NewFolderId)
        ' The retry loop has no upper bound and stops at the first result other than a repeat. If
        ' "New Folder" and "New Folder (1)" exist, the call with count 1 repeats, count becomes 2,
        ' and "New Folder (2)" is created.
        count = 1
        While ResultState = IPCCore.Channel.CreateNewFolderEventArgs.ResultType.FolderNameReapet
            NewName = String.Format("{0} ({1})", ShellExtension.NewFolder, count)
            ResultState = ChannelHelper.CreateNewFolder(Info.UserName, Info.SpaceName, PathTreeView.SelectedNode.Tag, NewName, NewFolderId)
            count += 1
        End While
        Select Case ResultState
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.Success
                ' The new node is added without a key, and selecting it opens it for the next
                ' create.
                Dim NewNode As TreeNode = PathTreeView.SelectedNode.Nodes.Add(NewName)
                ' The new node's Tag takes NewFolderId, as AddFolder does for ids, so later create,
                ' rename and share calls address the new folder.
                NewNode.Tag = NewFolderId
                PathTreeView.SelectedNode.Expand()
                PathTreeView.SelectedNode = NewNode
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.FolderNameNotAllow
                MsgBox(ShellExtension.FolderNameNotAllow, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.IsPhysicalFolder
                MsgBox(ShellExtension.IsPhysicalFolderCannotCreate, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.NotFoundFolder
                MsgBox(ShellExtension.NotFoundFolder, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.NotFoundSpace
                MsgBox(ShellExtension.NotFoundSpace, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.UnknownError
                MsgBox(ShellExtension.UnknownError, MsgBoxStyle.Information)
        End Select
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and touches only e.Argument and _Paths. The single (id, user,
    ''' space) triple is wrapped as a one-element array of arrays.
    ''' </summary>
    Private Sub CreateBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles CreateBackgroundWorker.DoWork
        e.Result = ChannelHelper.NewSharing(_Paths, New Object()() {e.Argument})
    End Sub

    Private Sub CreateBackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CreateBackgroundWorker.RunWorkerCompleted
        ' CanClose is set before Close, and closing ends the ShowDialog call in OK_Button_Click,
        ' which then disposes the dialog.
        _FrmProgressBar.CanClose = True
        _FrmProgressBar.Close()
        ' A failed call, such as an unavailable channel, is told to the user.
        If e.Error IsNot Nothing Then
            MsgBox(e.Error.Message, MsgBoxStyle.Information)
            Exit Sub
        End If
        ' Only Success closes this form with OK. Other results leave it open so another folder can
        ' be chosen and OK pressed again.
        Select Case CType(e.Result, IPCCore.Channel.CreateNewFolderEventArgs.ResultType)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.Success
                DialogResult = DialogResult.OK
                Me.Close()
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.FolderNameReapet
                MsgBox(ShellExtension.FolderNameRepeat, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.FolderNameNotAllow
                MsgBox(ShellExtension.FolderNameNotAllow, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.IsPhysicalFolder
                MsgBox(ShellExtension.IsPhysicalFolderCannotCreate, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.NotFoundFolder
                MsgBox(ShellExtension.NotFoundFolder, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.NotFoundSpace
                MsgBox(ShellExtension.NotFoundSpace, MsgBoxStyle.Information)
            Case IPCCore.Channel.CreateNewFolderEventArgs.ResultType.UnknownError
                MsgBox(ShellExtension.UnknownError, MsgBoxStyle.Information)
        End Select
    End Sub

    ''' <summary>
    ''' Expanding on select shows a folder's children as soon as it is picked.
    ''' </summary>
    Private Sub PathTreeView_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles PathTreeView.AfterSelect
        e.Node.Expand()
    End Sub
End Class
