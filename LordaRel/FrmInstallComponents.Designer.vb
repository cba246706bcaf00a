<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmInstallComponents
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmInstallComponents))
        Me.DownloadLabel = New System.Windows.Forms.Label()
        Me.DownloadProgressBar = New System.Windows.Forms.ProgressBar()
        Me.InstallLabel = New System.Windows.Forms.Label()
        Me.InstallProgressBar = New System.Windows.Forms.ProgressBar()
        Me.AllLabel = New System.Windows.Forms.Label()
        Me.AllProgressBar = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'DownloadLabel
        '
        Me.DownloadLabel.AutoSize = True
        Me.DownloadLabel.Location = New System.Drawing.Point(36, 39)
        Me.DownloadLabel.Name = "DownloadLabel"
        Me.DownloadLabel.Size = New System.Drawing.Size(53, 12)
        Me.DownloadLabel.TabIndex = 0
        Me.DownloadLabel.Text = "下載進度"
        '
        'DownloadProgressBar
        '
        Me.DownloadProgressBar.Location = New System.Drawing.Point(38, 55)
        Me.DownloadProgressBar.Name = "DownloadProgressBar"
        Me.DownloadProgressBar.Size = New System.Drawing.Size(646, 10)
        Me.DownloadProgressBar.TabIndex = 1
        '
        'InstallLabel
        '
        Me.InstallLabel.AutoSize = True
        Me.InstallLabel.Location = New System.Drawing.Point(36, 90)
        Me.InstallLabel.Name = "InstallLabel"
        Me.InstallLabel.Size = New System.Drawing.Size(53, 12)
        Me.InstallLabel.TabIndex = 2
        Me.InstallLabel.Text = "安裝進度"
        '
        'InstallProgressBar
        '
        Me.InstallProgressBar.Location = New System.Drawing.Point(38, 105)
        Me.InstallProgressBar.Name = "InstallProgressBar"
        Me.InstallProgressBar.Size = New System.Drawing.Size(646, 10)
        Me.InstallProgressBar.TabIndex = 1
        '
        'AllLabel
        '
        Me.AllLabel.AutoSize = True
        Me.AllLabel.Location = New System.Drawing.Point(36, 141)
        Me.AllLabel.Name = "AllLabel"
        Me.AllLabel.Size = New System.Drawing.Size(53, 12)
        Me.AllLabel.TabIndex = 2
        Me.AllLabel.Text = "整體進度"
        '
        'AllProgressBar
        '
        Me.AllProgressBar.Location = New System.Drawing.Point(38, 156)
        Me.AllProgressBar.Name = "AllProgressBar"
        Me.AllProgressBar.Size = New System.Drawing.Size(646, 10)
        Me.AllProgressBar.TabIndex = 1
        '
        'FrmInstallComponents
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(721, 211)
        Me.Controls.Add(Me.AllLabel)
        Me.Controls.Add(Me.InstallLabel)
        Me.Controls.Add(Me.AllProgressBar)
        Me.Controls.Add(Me.InstallProgressBar)
        Me.Controls.Add(Me.DownloadProgressBar)
        Me.Controls.Add(Me.DownloadLabel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmInstallComponents"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmInstallComponents"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents DownloadLabel As System.Windows.Forms.Label
    Private WithEvents DownloadProgressBar As System.Windows.Forms.ProgressBar
    Private WithEvents InstallLabel As System.Windows.Forms.Label
    Private WithEvents InstallProgressBar As System.Windows.Forms.ProgressBar
    Private WithEvents AllLabel As System.Windows.Forms.Label
    Private WithEvents AllProgressBar As System.Windows.Forms.ProgressBar
End Class
