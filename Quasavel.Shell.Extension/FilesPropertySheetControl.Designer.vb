<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FilesPropertySheetControl
    Inherits System.Windows.Forms.UserControl

    'UserControl 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ListViewGroup1 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Test", System.Windows.Forms.HorizontalAlignment.Left)
        Me.FileListView = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FileListViewContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenBrowserToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyUrlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileSharingGroupBox = New System.Windows.Forms.GroupBox()
        Me.FileListViewContextMenuStrip.SuspendLayout()
        Me.FileSharingGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'FileListView
        '
        Me.FileListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FileListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.FileListView.ContextMenuStrip = Me.FileListViewContextMenuStrip
        Me.FileListView.FullRowSelect = True
        ListViewGroup1.Header = "Test"
        ListViewGroup1.Name = "ListViewGroup1"
        Me.FileListView.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {ListViewGroup1})
        Me.FileListView.Location = New System.Drawing.Point(6, 21)
        Me.FileListView.MultiSelect = False
        Me.FileListView.Name = "FileListView"
        Me.FileListView.Size = New System.Drawing.Size(387, 241)
        Me.FileListView.TabIndex = 0
        Me.FileListView.UseCompatibleStateImageBehavior = False
        Me.FileListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "帳號"
        Me.ColumnHeader1.Width = 101
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "空間"
        Me.ColumnHeader2.Width = 100
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "路徑"
        Me.ColumnHeader3.Width = 427
        '
        'FileListViewContextMenuStrip
        '
        Me.FileListViewContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenBrowserToolStripMenuItem, Me.CopyUrlToolStripMenuItem})
        Me.FileListViewContextMenuStrip.Name = "FileListViewContextMenuStrip"
        Me.FileListViewContextMenuStrip.Size = New System.Drawing.Size(141, 48)
        '
        'OpenBrowserToolStripMenuItem
        '
        Me.OpenBrowserToolStripMenuItem.Name = "OpenBrowserToolStripMenuItem"
        Me.OpenBrowserToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.OpenBrowserToolStripMenuItem.Text = "開啟網頁(&B)"
        '
        'CopyUrlToolStripMenuItem
        '
        Me.CopyUrlToolStripMenuItem.Name = "CopyUrlToolStripMenuItem"
        Me.CopyUrlToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.CopyUrlToolStripMenuItem.Text = "複製網址(&C)"
        '
        'FileSharingGroupBox
        '
        Me.FileSharingGroupBox.Controls.Add(Me.FileListView)
        Me.FileSharingGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileSharingGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.FileSharingGroupBox.Name = "FileSharingGroupBox"
        Me.FileSharingGroupBox.Size = New System.Drawing.Size(399, 268)
        Me.FileSharingGroupBox.TabIndex = 1
        Me.FileSharingGroupBox.TabStop = False
        Me.FileSharingGroupBox.Text = "檔案分享路徑"
        '
        'FilesPropertySheetControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.FileSharingGroupBox)
        Me.Name = "FilesPropertySheetControl"
        Me.Size = New System.Drawing.Size(399, 268)
        Me.FileListViewContextMenuStrip.ResumeLayout(False)
        Me.FileSharingGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Private WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Private WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Private WithEvents FileListViewContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Private WithEvents OpenBrowserToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents CopyUrlToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents FileListView As System.Windows.Forms.ListView
    Private WithEvents FileSharingGroupBox As System.Windows.Forms.GroupBox

End Class
