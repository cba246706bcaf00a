Imports System.Windows.Forms
Partial Class FrmAppFlowData
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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
        Me.AppFlowListView = New System.Windows.Forms.ListView()
        Me.NameColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FlowColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TotalFlowColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.UpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'AppFlowListView
        '
        Me.AppFlowListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader, Me.FlowColumnHeader, Me.TotalFlowColumnHeader})
        Me.AppFlowListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AppFlowListView.FullRowSelect = True
        Me.AppFlowListView.Location = New System.Drawing.Point(0, 0)
        Me.AppFlowListView.MultiSelect = False
        Me.AppFlowListView.Name = "AppFlowListView"
        Me.AppFlowListView.Size = New System.Drawing.Size(784, 562)
        Me.AppFlowListView.TabIndex = 0
        Me.AppFlowListView.UseCompatibleStateImageBehavior = False
        Me.AppFlowListView.View = System.Windows.Forms.View.Details
        '
        'NameColumnHeader
        '
        Me.NameColumnHeader.Text = "應用程式 / 執行檔"
        Me.NameColumnHeader.Width = 350
        '
        'FlowColumnHeader
        '
        Me.FlowColumnHeader.Text = "Current Flow (Upload / Download)"
        Me.FlowColumnHeader.Width = 200
        '
        'TotalFlowColumnHeader
        '
        Me.TotalFlowColumnHeader.Text = "Total Flow (Upload / Download)"
        Me.TotalFlowColumnHeader.Width = 200
        '
        'UpdateTimer
        '
        Me.UpdateTimer.Enabled = True
        Me.UpdateTimer.Interval = 1000
        '
        'FrmAppFlowData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.AppFlowListView)
        Me.Name = "FrmAppFlowData"
        Me.Text = "FrmAppFlowData"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents AppFlowListView As System.Windows.Forms.ListView
    Private WithEvents NameColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents FlowColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents TotalFlowColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents UpdateTimer As System.Windows.Forms.Timer
End Class
