<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelectInitType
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSelectInitType))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.MoveRadioButton = New System.Windows.Forms.RadioButton()
        Me.MoveLabel = New System.Windows.Forms.Label()
        Me.MovePictureBox = New System.Windows.Forms.PictureBox()
        Me.InitRadioButton = New System.Windows.Forms.RadioButton()
        Me.InitLabel = New System.Windows.Forms.Label()
        Me.InitPictureBox = New System.Windows.Forms.PictureBox()
        Me.BrowserShareHelpCheckBox = New System.Windows.Forms.CheckBox()
        Me.NoInitRadioButton = New System.Windows.Forms.RadioButton()
        Me.NoInitLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.MovePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InitPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(303, 360)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 27)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Enabled = False
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 21)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "確定"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 21)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "取消"
        '
        'MoveRadioButton
        '
        Me.MoveRadioButton.AutoSize = True
        Me.MoveRadioButton.Location = New System.Drawing.Point(30, 77)
        Me.MoveRadioButton.Name = "MoveRadioButton"
        Me.MoveRadioButton.Size = New System.Drawing.Size(107, 16)
        Me.MoveRadioButton.TabIndex = 1
        Me.MoveRadioButton.TabStop = True
        Me.MoveRadioButton.Text = "我要轉移設定檔"
        Me.MoveRadioButton.UseVisualStyleBackColor = True
        '
        'MoveLabel
        '
        Me.MoveLabel.Location = New System.Drawing.Point(46, 100)
        Me.MoveLabel.Name = "MoveLabel"
        Me.MoveLabel.Size = New System.Drawing.Size(402, 32)
        Me.MoveLabel.TabIndex = 2
        Me.MoveLabel.Text = "重灌作業系統或更換新電腦，要將舊的分享設定轉移到這個系統。"
        '
        'MovePictureBox
        '
        Me.MovePictureBox.Image = CType(resources.GetObject("MovePictureBox.Image"), System.Drawing.Image)
        Me.MovePictureBox.Location = New System.Drawing.Point(46, 135)
        Me.MovePictureBox.Name = "MovePictureBox"
        Me.MovePictureBox.Size = New System.Drawing.Size(161, 45)
        Me.MovePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.MovePictureBox.TabIndex = 3
        Me.MovePictureBox.TabStop = False
        '
        'InitRadioButton
        '
        Me.InitRadioButton.AutoSize = True
        Me.InitRadioButton.Location = New System.Drawing.Point(30, 209)
        Me.InitRadioButton.Name = "InitRadioButton"
        Me.InitRadioButton.Size = New System.Drawing.Size(107, 16)
        Me.InitRadioButton.TabIndex = 4
        Me.InitRadioButton.TabStop = True
        Me.InitRadioButton.Text = "建立新的設定檔"
        Me.InitRadioButton.UseVisualStyleBackColor = True
        '
        'InitLabel
        '
        Me.InitLabel.Location = New System.Drawing.Point(46, 233)
        Me.InitLabel.Name = "InitLabel"
        Me.InitLabel.Size = New System.Drawing.Size(402, 34)
        Me.InitLabel.TabIndex = 5
        Me.InitLabel.Text = "建立全新的設定檔來分享此電腦的檔案"
        '
        'InitPictureBox
        '
        Me.InitPictureBox.Image = CType(resources.GetObject("InitPictureBox.Image"), System.Drawing.Image)
        Me.InitPictureBox.Location = New System.Drawing.Point(46, 270)
        Me.InitPictureBox.Name = "InitPictureBox"
        Me.InitPictureBox.Size = New System.Drawing.Size(45, 45)
        Me.InitPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.InitPictureBox.TabIndex = 6
        Me.InitPictureBox.TabStop = False
        '
        'BrowserShareHelpCheckBox
        '
        Me.BrowserShareHelpCheckBox.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.BrowserShareHelpCheckBox.Checked = True
        Me.BrowserShareHelpCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.BrowserShareHelpCheckBox.Enabled = False
        Me.BrowserShareHelpCheckBox.Location = New System.Drawing.Point(46, 322)
        Me.BrowserShareHelpCheckBox.Name = "BrowserShareHelpCheckBox"
        Me.BrowserShareHelpCheckBox.Size = New System.Drawing.Size(400, 35)
        Me.BrowserShareHelpCheckBox.TabIndex = 7
        Me.BrowserShareHelpCheckBox.Text = "瀏覽空間設定教學(未勾選請至新手上路瀏覽教學)"
        Me.BrowserShareHelpCheckBox.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.BrowserShareHelpCheckBox.UseVisualStyleBackColor = True
        '
        'NoInitRadioButton
        '
        Me.NoInitRadioButton.AutoSize = True
        Me.NoInitRadioButton.Location = New System.Drawing.Point(30, 12)
        Me.NoInitRadioButton.Name = "NoInitRadioButton"
        Me.NoInitRadioButton.Size = New System.Drawing.Size(95, 16)
        Me.NoInitRadioButton.TabIndex = 1
        Me.NoInitRadioButton.TabStop = True
        Me.NoInitRadioButton.Text = "現在不要設定"
        Me.NoInitRadioButton.UseVisualStyleBackColor = True
        '
        'NoInitLabel
        '
        Me.NoInitLabel.Location = New System.Drawing.Point(46, 31)
        Me.NoInitLabel.Name = "NoInitLabel"
        Me.NoInitLabel.Size = New System.Drawing.Size(402, 43)
        Me.NoInitLabel.TabIndex = 2
        Me.NoInitLabel.Text = "不初始化將無法分享檔案，請稍候至 Quasavel 網站初始化系統"
        '
        'FrmSelectInitType
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(461, 398)
        Me.Controls.Add(Me.BrowserShareHelpCheckBox)
        Me.Controls.Add(Me.InitPictureBox)
        Me.Controls.Add(Me.InitLabel)
        Me.Controls.Add(Me.InitRadioButton)
        Me.Controls.Add(Me.MovePictureBox)
        Me.Controls.Add(Me.NoInitLabel)
        Me.Controls.Add(Me.MoveLabel)
        Me.Controls.Add(Me.NoInitRadioButton)
        Me.Controls.Add(Me.MoveRadioButton)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSelectInitType"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "選擇初始化類型"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.MovePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InitPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents OK_Button As System.Windows.Forms.Button
    Private WithEvents Cancel_Button As System.Windows.Forms.Button
    Private WithEvents MoveRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents MoveLabel As System.Windows.Forms.Label
    Private WithEvents MovePictureBox As System.Windows.Forms.PictureBox
    Private WithEvents InitRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents InitLabel As System.Windows.Forms.Label
    Private WithEvents InitPictureBox As System.Windows.Forms.PictureBox
    Private WithEvents BrowserShareHelpCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents NoInitRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents NoInitLabel As System.Windows.Forms.Label

End Class
