<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FolderPropertySheetControl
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
        Me.SharingListGroupBox = New System.Windows.Forms.GroupBox()
        Me.PathListBox = New System.Windows.Forms.ListBox()
        Me.SharingListGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'SharingListGroupBox
        '
        Me.SharingListGroupBox.Controls.Add(Me.PathListBox)
        Me.SharingListGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SharingListGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.SharingListGroupBox.Name = "SharingListGroupBox"
        Me.SharingListGroupBox.Size = New System.Drawing.Size(320, 264)
        Me.SharingListGroupBox.TabIndex = 1
        Me.SharingListGroupBox.TabStop = False
        Me.SharingListGroupBox.Text = "有分享的資料夾與檔案"
        '
        'PathListBox
        '
        Me.PathListBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PathListBox.FormattingEnabled = True
        Me.PathListBox.HorizontalScrollbar = True
        Me.PathListBox.ItemHeight = 12
        Me.PathListBox.Location = New System.Drawing.Point(3, 18)
        Me.PathListBox.Name = "PathListBox"
        Me.PathListBox.Size = New System.Drawing.Size(314, 243)
        Me.PathListBox.TabIndex = 0
        '
        'FolderPropertySheetControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SharingListGroupBox)
        Me.Name = "FolderPropertySheetControl"
        Me.Size = New System.Drawing.Size(320, 264)
        Me.SharingListGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents SharingListGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents PathListBox As System.Windows.Forms.ListBox

End Class
