<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SeparatorLabel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextLabel = New System.Windows.Forms.Label()
        Me.SLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'TextLabel
        '
        Me.TextLabel.AutoSize = True
        Me.TextLabel.Location = New System.Drawing.Point(0, 0)
        Me.TextLabel.Name = "TextLabel"
        Me.TextLabel.Size = New System.Drawing.Size(0, 12)
        Me.TextLabel.TabIndex = 0
        '
        'SLabel
        '
        Me.SLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SLabel.Location = New System.Drawing.Point(3, 5)
        Me.SLabel.Name = "SLabel"
        Me.SLabel.Size = New System.Drawing.Size(146, 2)
        Me.SLabel.TabIndex = 1
        '
        'SeparatorLabel
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.SLabel)
        Me.Controls.Add(Me.TextLabel)
        Me.Name = "SeparatorLabel"
        Me.Size = New System.Drawing.Size(150, 12)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents TextLabel As System.Windows.Forms.Label
    Private WithEvents SLabel As System.Windows.Forms.Label

End Class
