<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWaitingConnection
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.TipLabel = New System.Windows.Forms.Label()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.LaunchOfflineModeButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TipLabel
        '
        Me.TipLabel.AutoSize = True
        Me.TipLabel.Location = New System.Drawing.Point(57, 43)
        Me.TipLabel.Name = "TipLabel"
        Me.TipLabel.Size = New System.Drawing.Size(291, 12)
        Me.TipLabel.TabIndex = 0
        Me.TipLabel.Text = "Can't connect to server, please check network or server status."
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(59, 58)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(504, 23)
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar.TabIndex = 1
        '
        'LaunchOfflineModeButton
        '
        Me.LaunchOfflineModeButton.Location = New System.Drawing.Point(430, 102)
        Me.LaunchOfflineModeButton.Name = "LaunchOfflineModeButton"
        Me.LaunchOfflineModeButton.Size = New System.Drawing.Size(132, 23)
        Me.LaunchOfflineModeButton.TabIndex = 2
        Me.LaunchOfflineModeButton.Text = "Launch Offline Mode"
        Me.LaunchOfflineModeButton.UseVisualStyleBackColor = True
        '
        'FrmWaitingConnection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(623, 143)
        Me.Controls.Add(Me.LaunchOfflineModeButton)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.TipLabel)
        Me.MaximizeBox = False
        Me.Name = "FrmWaitingConnection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmWaitingConnection"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents TipLabel As System.Windows.Forms.Label
    Private WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Private WithEvents LaunchOfflineModeButton As System.Windows.Forms.Button
End Class
