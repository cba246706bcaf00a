<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelectAppShortCutType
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.NetworkLabel = New System.Windows.Forms.Label()
        Me.NetworkRadioButton = New System.Windows.Forms.RadioButton()
        Me.LocalRadioButton = New System.Windows.Forms.RadioButton()
        Me.LocalLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(303, 150)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 27)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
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
        'NetworkLabel
        '
        Me.NetworkLabel.Location = New System.Drawing.Point(46, 31)
        Me.NetworkLabel.Name = "NetworkLabel"
        Me.NetworkLabel.Size = New System.Drawing.Size(402, 43)
        Me.NetworkLabel.TabIndex = 4
        Me.NetworkLabel.Text = "任何修改設定的動作都將儲存於伺服器，並將設定同步到其他使用網路設定的電腦。"
        '
        'NetworkRadioButton
        '
        Me.NetworkRadioButton.AutoSize = True
        Me.NetworkRadioButton.Checked = True
        Me.NetworkRadioButton.Location = New System.Drawing.Point(30, 12)
        Me.NetworkRadioButton.Name = "NetworkRadioButton"
        Me.NetworkRadioButton.Size = New System.Drawing.Size(71, 16)
        Me.NetworkRadioButton.TabIndex = 3
        Me.NetworkRadioButton.TabStop = True
        Me.NetworkRadioButton.Text = "網路設定"
        Me.NetworkRadioButton.UseVisualStyleBackColor = True
        '
        'LocalRadioButton
        '
        Me.LocalRadioButton.AutoSize = True
        Me.LocalRadioButton.Location = New System.Drawing.Point(30, 77)
        Me.LocalRadioButton.Name = "LocalRadioButton"
        Me.LocalRadioButton.Size = New System.Drawing.Size(71, 16)
        Me.LocalRadioButton.TabIndex = 3
        Me.LocalRadioButton.Text = "本機設定"
        Me.LocalRadioButton.UseVisualStyleBackColor = True
        '
        'LocalLabel
        '
        Me.LocalLabel.Location = New System.Drawing.Point(46, 96)
        Me.LocalLabel.Name = "LocalLabel"
        Me.LocalLabel.Size = New System.Drawing.Size(402, 43)
        Me.LocalLabel.TabIndex = 4
        Me.LocalLabel.Text = "任何修改設定的動作都儲存於本機，並不影響到其他電腦。"
        '
        'FrmSelectAppShortCutType
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(461, 188)
        Me.Controls.Add(Me.LocalLabel)
        Me.Controls.Add(Me.NetworkLabel)
        Me.Controls.Add(Me.LocalRadioButton)
        Me.Controls.Add(Me.NetworkRadioButton)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSelectAppShortCutType"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FrmSelectAppShortCutType"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents OK_Button As System.Windows.Forms.Button
    Private WithEvents Cancel_Button As System.Windows.Forms.Button
    Private WithEvents NetworkLabel As System.Windows.Forms.Label
    Private WithEvents NetworkRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents LocalRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents LocalLabel As System.Windows.Forms.Label

End Class
