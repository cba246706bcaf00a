<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HScrollBar
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BarPanel = New System.Windows.Forms.Panel()
        Me.LargeMoveTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DragMoveTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'BarPanel
        '
        Me.BarPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.BarPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.BarPanel.Location = New System.Drawing.Point(0, 0)
        Me.BarPanel.Name = "BarPanel"
        Me.BarPanel.Size = New System.Drawing.Size(200, 10)
        Me.BarPanel.TabIndex = 0
        '
        'HScrollBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gray
        Me.Controls.Add(Me.BarPanel)
        Me.Name = "HScrollBar"
        Me.Size = New System.Drawing.Size(544, 10)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents BarPanel As System.Windows.Forms.Panel
    Private WithEvents LargeMoveTimer As System.Windows.Forms.Timer
    Private WithEvents DragMoveTimer As System.Windows.Forms.Timer

End Class
