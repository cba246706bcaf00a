<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAppListRating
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.StarPictureBox1 = New System.Windows.Forms.PictureBox()
        Me.StarPictureBox2 = New System.Windows.Forms.PictureBox()
        Me.StarPictureBox3 = New System.Windows.Forms.PictureBox()
        Me.StarPictureBox4 = New System.Windows.Forms.PictureBox()
        Me.StarPictureBox5 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DescriptionTextBox = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.StarPictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StarPictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StarPictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StarPictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StarPictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(277, 253)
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
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "分數"
        '
        'StarPictureBox1
        '
        Me.StarPictureBox1.Location = New System.Drawing.Point(15, 29)
        Me.StarPictureBox1.Margin = New System.Windows.Forms.Padding(3, 3, 1, 3)
        Me.StarPictureBox1.Name = "StarPictureBox1"
        Me.StarPictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.StarPictureBox1.TabIndex = 2
        Me.StarPictureBox1.TabStop = False
        Me.StarPictureBox1.Tag = "1"
        '
        'StarPictureBox2
        '
        Me.StarPictureBox2.Location = New System.Drawing.Point(33, 29)
        Me.StarPictureBox2.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.StarPictureBox2.Name = "StarPictureBox2"
        Me.StarPictureBox2.Size = New System.Drawing.Size(16, 16)
        Me.StarPictureBox2.TabIndex = 2
        Me.StarPictureBox2.TabStop = False
        Me.StarPictureBox2.Tag = "2"
        '
        'StarPictureBox3
        '
        Me.StarPictureBox3.Location = New System.Drawing.Point(51, 29)
        Me.StarPictureBox3.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.StarPictureBox3.Name = "StarPictureBox3"
        Me.StarPictureBox3.Size = New System.Drawing.Size(16, 16)
        Me.StarPictureBox3.TabIndex = 2
        Me.StarPictureBox3.TabStop = False
        Me.StarPictureBox3.Tag = "3"
        '
        'StarPictureBox4
        '
        Me.StarPictureBox4.Location = New System.Drawing.Point(69, 29)
        Me.StarPictureBox4.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.StarPictureBox4.Name = "StarPictureBox4"
        Me.StarPictureBox4.Size = New System.Drawing.Size(16, 16)
        Me.StarPictureBox4.TabIndex = 2
        Me.StarPictureBox4.TabStop = False
        Me.StarPictureBox4.Tag = "4"
        '
        'StarPictureBox5
        '
        Me.StarPictureBox5.Location = New System.Drawing.Point(87, 29)
        Me.StarPictureBox5.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.StarPictureBox5.Name = "StarPictureBox5"
        Me.StarPictureBox5.Size = New System.Drawing.Size(16, 16)
        Me.StarPictureBox5.TabIndex = 2
        Me.StarPictureBox5.TabStop = False
        Me.StarPictureBox5.Tag = "5"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 12)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "描述"
        '
        'DescriptionTextBox
        '
        Me.DescriptionTextBox.Location = New System.Drawing.Point(15, 64)
        Me.DescriptionTextBox.Multiline = True
        Me.DescriptionTextBox.Name = "DescriptionTextBox"
        Me.DescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DescriptionTextBox.Size = New System.Drawing.Size(408, 183)
        Me.DescriptionTextBox.TabIndex = 4
        '
        'FrmAppListRating
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(435, 291)
        Me.Controls.Add(Me.DescriptionTextBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.StarPictureBox5)
        Me.Controls.Add(Me.StarPictureBox4)
        Me.Controls.Add(Me.StarPictureBox3)
        Me.Controls.Add(Me.StarPictureBox2)
        Me.Controls.Add(Me.StarPictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAppListRating"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FrmAppListRating"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.StarPictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StarPictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StarPictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StarPictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StarPictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents OK_Button As System.Windows.Forms.Button
    Private WithEvents Cancel_Button As System.Windows.Forms.Button
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents StarPictureBox1 As System.Windows.Forms.PictureBox
    Private WithEvents StarPictureBox2 As System.Windows.Forms.PictureBox
    Private WithEvents StarPictureBox3 As System.Windows.Forms.PictureBox
    Private WithEvents StarPictureBox4 As System.Windows.Forms.PictureBox
    Private WithEvents StarPictureBox5 As System.Windows.Forms.PictureBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents DescriptionTextBox As System.Windows.Forms.TextBox
End Class
