<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSetAssociations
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
        Me.components = New System.ComponentModel.Container()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.TipLabel = New System.Windows.Forms.Label()
        Me.SelectAllCheckBox = New System.Windows.Forms.CheckBox()
        Me.ExtensionListView = New System.Windows.Forms.ListView()
        Me.NameColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DescriptionColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CurrentDefaultColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.NewDefaultColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ExtensionImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.TitleLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.TitleLabel.Location = New System.Drawing.Point(25, 22)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(176, 20)
        Me.TitleLabel.TabIndex = 0
        Me.TitleLabel.Text = "Set associations for {0}"
        '
        'TipLabel
        '
        Me.TipLabel.AutoSize = True
        Me.TipLabel.Location = New System.Drawing.Point(29, 52)
        Me.TipLabel.Name = "TipLabel"
        Me.TipLabel.Size = New System.Drawing.Size(256, 12)
        Me.TipLabel.TabIndex = 1
        Me.TipLabel.Text = "Select the extensions you want {0} to open by default."
        '
        'SelectAllCheckBox
        '
        Me.SelectAllCheckBox.AutoSize = True
        Me.SelectAllCheckBox.Location = New System.Drawing.Point(31, 81)
        Me.SelectAllCheckBox.Name = "SelectAllCheckBox"
        Me.SelectAllCheckBox.Size = New System.Drawing.Size(68, 16)
        Me.SelectAllCheckBox.TabIndex = 2
        Me.SelectAllCheckBox.Text = "Select &All"
        Me.SelectAllCheckBox.UseVisualStyleBackColor = True
        '
        'ExtensionListView
        '
        Me.ExtensionListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExtensionListView.CheckBoxes = True
        Me.ExtensionListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader, Me.DescriptionColumnHeader, Me.CurrentDefaultColumnHeader, Me.NewDefaultColumnHeader})
        Me.ExtensionListView.FullRowSelect = True
        Me.ExtensionListView.Location = New System.Drawing.Point(29, 104)
        Me.ExtensionListView.Name = "ExtensionListView"
        Me.ExtensionListView.Size = New System.Drawing.Size(605, 224)
        Me.ExtensionListView.SmallImageList = Me.ExtensionImageList
        Me.ExtensionListView.TabIndex = 3
        Me.ExtensionListView.UseCompatibleStateImageBehavior = False
        Me.ExtensionListView.View = System.Windows.Forms.View.Details
        '
        'NameColumnHeader
        '
        Me.NameColumnHeader.Text = "Name"
        Me.NameColumnHeader.Width = 80
        '
        'DescriptionColumnHeader
        '
        Me.DescriptionColumnHeader.Text = "Description"
        Me.DescriptionColumnHeader.Width = 200
        '
        'CurrentDefaultColumnHeader
        '
        Me.CurrentDefaultColumnHeader.Text = "Current Default"
        Me.CurrentDefaultColumnHeader.Width = 150
        '
        'NewDefaultColumnHeader
        '
        Me.NewDefaultColumnHeader.Text = "New Default"
        Me.NewDefaultColumnHeader.Width = 150
        '
        'ExtensionImageList
        '
        Me.ExtensionImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ExtensionImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ExtensionImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SaveButton.Location = New System.Drawing.Point(478, 335)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 4
        Me.SaveButton.Text = "&Close"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(559, 334)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 4
        Me.Cancel_Button.Text = "&Close"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'FrmSetAssociations
        '
        Me.AcceptButton = Me.SaveButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(659, 370)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.ExtensionListView)
        Me.Controls.Add(Me.SelectAllCheckBox)
        Me.Controls.Add(Me.TipLabel)
        Me.Controls.Add(Me.TitleLabel)
        Me.Name = "FrmSetAssociations"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FrmSetAssociations"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents TitleLabel As System.Windows.Forms.Label
    Private WithEvents TipLabel As System.Windows.Forms.Label
    Private WithEvents SelectAllCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents ExtensionListView As System.Windows.Forms.ListView
    Private WithEvents NameColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents DescriptionColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents CurrentDefaultColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents NewDefaultColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents SaveButton As System.Windows.Forms.Button
    Private WithEvents ExtensionImageList As System.Windows.Forms.ImageList
    Private WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
