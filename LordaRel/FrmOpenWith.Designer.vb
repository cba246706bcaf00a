<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOpenWith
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
        Dim desc4 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Recommended Programs", System.Windows.Forms.HorizontalAlignment.Left)
        Dim desc5 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Other Programs", System.Windows.Forms.HorizontalAlignment.Left)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.IconPictureBox = New System.Windows.Forms.PictureBox()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.FileNameLabel = New System.Windows.Forms.Label()
        Me.AppListView = New System.Windows.Forms.ListView()
        Me.AppNameColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.CompanyColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.SourceColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.IconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.AlwaysUseCheckBox = New System.Windows.Forms.CheckBox()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.ShowAllAppCheckBox = New System.Windows.Forms.CheckBox()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(427, 481)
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
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(13, 13)
        Me.IconPictureBox.Name = "IconPictureBox"
        Me.IconPictureBox.Size = New System.Drawing.Size(32, 32)
        Me.IconPictureBox.TabIndex = 1
        Me.IconPictureBox.TabStop = False
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(52, 13)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(254, 12)
        Me.DescriptionLabel.TabIndex = 2
        Me.DescriptionLabel.Text = "Choose the program you want to use to open this file:"
        '
        'FileNameLabel
        '
        Me.FileNameLabel.AutoSize = True
        Me.FileNameLabel.Location = New System.Drawing.Point(52, 44)
        Me.FileNameLabel.Name = "FileNameLabel"
        Me.FileNameLabel.Size = New System.Drawing.Size(44, 12)
        Me.FileNameLabel.TabIndex = 2
        Me.FileNameLabel.Text = "File: {0}"
        '
        'AppListView
        '
        Me.AppListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.AppNameColumnHeader, Me.CompanyColumnHeader, Me.SourceColumnHeader})
        desc4.Header = "Recommended Programs"
        desc4.Name = "RecommendedProgramsListViewGroup"
        desc5.Header = "Other Programs"
        desc5.Name = "OtherProgramsListViewGroup"
        Me.AppListView.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {desc4, desc5})
        Me.AppListView.LargeImageList = Me.IconImageList
        Me.AppListView.Location = New System.Drawing.Point(13, 68)
        Me.AppListView.MultiSelect = False
        Me.AppListView.Name = "AppListView"
        Me.AppListView.Size = New System.Drawing.Size(560, 350)
        Me.AppListView.TabIndex = 3
        Me.AppListView.TileSize = New System.Drawing.Size(260, 48)
        Me.AppListView.UseCompatibleStateImageBehavior = False
        Me.AppListView.View = System.Windows.Forms.View.Tile
        '
        'AppNameColumnHeader
        '
        Me.AppNameColumnHeader.Text = ""
        '
        'CompanyColumnHeader
        '
        Me.CompanyColumnHeader.Text = ""
        '
        'SourceColumnHeader
        '
        Me.SourceColumnHeader.Text = ""
        '
        'IconImageList
        '
        Me.IconImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.IconImageList.ImageSize = New System.Drawing.Size(32, 32)
        Me.IconImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'AlwaysUseCheckBox
        '
        Me.AlwaysUseCheckBox.AutoSize = True
        Me.AlwaysUseCheckBox.Location = New System.Drawing.Point(12, 451)
        Me.AlwaysUseCheckBox.Name = "AlwaysUseCheckBox"
        Me.AlwaysUseCheckBox.Size = New System.Drawing.Size(287, 16)
        Me.AlwaysUseCheckBox.TabIndex = 4
        Me.AlwaysUseCheckBox.Text = "&Always use the selected program to open this kind of file"
        Me.AlwaysUseCheckBox.UseVisualStyleBackColor = True
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(498, 425)
        Me.BrowseButton.Name = "BrowseButton"
        Me.BrowseButton.Size = New System.Drawing.Size(75, 23)
        Me.BrowseButton.TabIndex = 5
        Me.BrowseButton.Text = "&Browse..."
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'ShowAllAppCheckBox
        '
        Me.ShowAllAppCheckBox.AutoSize = True
        Me.ShowAllAppCheckBox.Location = New System.Drawing.Point(12, 429)
        Me.ShowAllAppCheckBox.Name = "ShowAllAppCheckBox"
        Me.ShowAllAppCheckBox.Size = New System.Drawing.Size(154, 16)
        Me.ShowAllAppCheckBox.TabIndex = 4
        Me.ShowAllAppCheckBox.Text = "&Show all apps from Quasavel"
        Me.ShowAllAppCheckBox.UseVisualStyleBackColor = True
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(40, 232)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(505, 23)
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar.TabIndex = 6
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.DefaultExt = "exe"
        Me.OpenFileDialog.Filter = "Programs|*.exe;*.pif;*.com;*.bat;*.cmd|All Files|*.*"
        Me.OpenFileDialog.Title = "Open with..."
        '
        'FrmOpenWith
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(585, 519)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.ShowAllAppCheckBox)
        Me.Controls.Add(Me.AlwaysUseCheckBox)
        Me.Controls.Add(Me.AppListView)
        Me.Controls.Add(Me.FileNameLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.IconPictureBox)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmOpenWith"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmOpenWith"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents OK_Button As System.Windows.Forms.Button
    Private WithEvents Cancel_Button As System.Windows.Forms.Button
    Private WithEvents IconPictureBox As System.Windows.Forms.PictureBox
    Private WithEvents DescriptionLabel As System.Windows.Forms.Label
    Private WithEvents FileNameLabel As System.Windows.Forms.Label
    Private WithEvents AppListView As System.Windows.Forms.ListView
    Private WithEvents AlwaysUseCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents BrowseButton As System.Windows.Forms.Button
    Private WithEvents ShowAllAppCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents IconImageList As System.Windows.Forms.ImageList
    Private WithEvents AppNameColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents CompanyColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents SourceColumnHeader As System.Windows.Forms.ColumnHeader
    Private WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Private WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog

End Class
