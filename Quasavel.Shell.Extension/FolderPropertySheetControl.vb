Public Class FolderPropertySheetControl
    Private Sub New()
        ' 這個呼叫是 Windows Form 設計工具所需的。
        InitializeComponent()

        '在 InitializeComponent() 呼叫之後加入任何初始設定。
        SharingListGroupBox.Text = My.Resources.ShellExtension.SharedDictionariesAndFiles
    End Sub

    Public Sub New(ByVal Paths As String())
        '這個呼叫是 Windows Form 設計工具所需的。
        Me.New()

        '在 InitializeComponent() 呼叫之後加入任何初始設定。
        For Each Path As String In Paths
            Dim SharingList = RecoverSharingList(Path)
            ' Each folder's results are sorted on their own, so the whole list follows the input
            ' order and is sorted only within each folder.
            Array.Sort(SharingList)

            For Each Pathinfo In SharingList
                PathListBox.Items.Add(Pathinfo.Path)
            Next
        Next
    End Sub

End Class
