<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAppListOrganizeCategories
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
        Me.CategoryListBox = New System.Windows.Forms.ListBox()
        Me.MoveUpButton = New System.Windows.Forms.Button()
        Me.MoveTopButton = New System.Windows.Forms.Button()
        Me.MoveBottomButton = New System.Windows.Forms.Button()
        Me.MoveDownButton = New System.Windows.Forms.Button()
        Me.InsertButton = New System.Windows.Forms.Button()
        Me.EditButton = New System.Windows.Forms.Button()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.SeparatorLabel1 = New LordaRel.SeparatorLabel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CategoryListBox
        '
        Me.CategoryListBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CategoryListBox.FormattingEnabled = True
        Me.CategoryListBox.IntegralHeight = False
        Me.CategoryListBox.ItemHeight = 36
        Me.CategoryListBox.Location = New System.Drawing.Point(12, 13)
        Me.CategoryListBox.Name = "CategoryListBox"
        Me.CategoryListBox.Size = New System.Drawing.Size(370, 383)
        Me.CategoryListBox.TabIndex = 0
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Enabled = False
        Me.MoveUpButton.Location = New System.Drawing.Point(388, 167)
        Me.MoveUpButton.Name = "MoveUpButton"
        Me.MoveUpButton.Size = New System.Drawing.Size(39, 39)
        Me.MoveUpButton.TabIndex = 2
        Me.MoveUpButton.UseVisualStyleBackColor = True
        '
        'MoveTopButton
        '
        Me.MoveTopButton.Enabled = False
        Me.MoveTopButton.Location = New System.Drawing.Point(388, 119)
        Me.MoveTopButton.Name = "MoveTopButton"
        Me.MoveTopButton.Size = New System.Drawing.Size(39, 39)
        Me.MoveTopButton.TabIndex = 1
        Me.MoveTopButton.UseVisualStyleBackColor = True
        '
        'MoveBottomButton
        '
        Me.MoveBottomButton.Enabled = False
        Me.MoveBottomButton.Location = New System.Drawing.Point(388, 263)
        Me.MoveBottomButton.Name = "MoveBottomButton"
        Me.MoveBottomButton.Size = New System.Drawing.Size(39, 39)
        Me.MoveBottomButton.TabIndex = 4
        Me.MoveBottomButton.UseVisualStyleBackColor = True
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Enabled = False
        Me.MoveDownButton.Location = New System.Drawing.Point(388, 215)
        Me.MoveDownButton.Name = "MoveDownButton"
        Me.MoveDownButton.Size = New System.Drawing.Size(39, 39)
        Me.MoveDownButton.TabIndex = 3
        Me.MoveDownButton.UseVisualStyleBackColor = True
        '
        'InsertButton
        '
        Me.InsertButton.Enabled = False
        Me.InsertButton.Location = New System.Drawing.Point(186, 402)
        Me.InsertButton.Name = "InsertButton"
        Me.InsertButton.Size = New System.Drawing.Size(75, 23)
        Me.InsertButton.TabIndex = 6
        Me.InsertButton.Text = "插入(&I)"
        Me.InsertButton.UseVisualStyleBackColor = True
        Me.InsertButton.Visible = False
        '
        'EditButton
        '
        Me.EditButton.Enabled = False
        Me.EditButton.Location = New System.Drawing.Point(267, 402)
        Me.EditButton.Name = "EditButton"
        Me.EditButton.Size = New System.Drawing.Size(75, 23)
        Me.EditButton.TabIndex = 7
        Me.EditButton.Text = "編輯(&E)"
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'DeleteButton
        '
        Me.DeleteButton.Enabled = False
        Me.DeleteButton.Location = New System.Drawing.Point(348, 402)
        Me.DeleteButton.Name = "DeleteButton"
        Me.DeleteButton.Size = New System.Drawing.Size(75, 23)
        Me.DeleteButton.TabIndex = 8
        Me.DeleteButton.Text = "刪除(&D)"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(277, 446)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 27)
        Me.TableLayoutPanel1.TabIndex = 10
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
        'AddButton
        '
        Me.AddButton.Location = New System.Drawing.Point(186, 402)
        Me.AddButton.Name = "AddButton"
        Me.AddButton.Size = New System.Drawing.Size(75, 23)
        Me.AddButton.TabIndex = 5
        Me.AddButton.Text = "新增(&A)"
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'SeparatorLabel1
        '
        Me.SeparatorLabel1.Location = New System.Drawing.Point(12, 431)
        Me.SeparatorLabel1.Name = "SeparatorLabel1"
        Me.SeparatorLabel1.Size = New System.Drawing.Size(411, 12)
        Me.SeparatorLabel1.TabIndex = 9
        '
        'FrmAppListOrganizeCategories
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(435, 485)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.EditButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.InsertButton)
        Me.Controls.Add(Me.MoveDownButton)
        Me.Controls.Add(Me.MoveBottomButton)
        Me.Controls.Add(Me.MoveTopButton)
        Me.Controls.Add(Me.MoveUpButton)
        Me.Controls.Add(Me.CategoryListBox)
        Me.Controls.Add(Me.SeparatorLabel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAppListOrganizeCategories"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FrmAppListOrganizeCategories"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents SeparatorLabel1 As LordaRel.SeparatorLabel
    Private WithEvents CategoryListBox As ListBox
    Private WithEvents MoveUpButton As Button
    Private WithEvents MoveTopButton As Button
    Private WithEvents MoveBottomButton As Button
    Private WithEvents MoveDownButton As Button
    Private WithEvents InsertButton As Button
    Private WithEvents EditButton As Button
    Private WithEvents DeleteButton As Button
    Private WithEvents TableLayoutPanel1 As TableLayoutPanel
    Private WithEvents OK_Button As Button
    Private WithEvents Cancel_Button As Button
    Private WithEvents AddButton As Button
End Class
