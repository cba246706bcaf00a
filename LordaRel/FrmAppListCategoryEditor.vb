' Presents a dialog for entering a category name and picking an icon, listing the icon resource's
' bitmap names in an owner-drawn list box. Setting CategoryName before showing the dialog switches
' its title from new to edit, and the chosen icon is read back by name through IconName.
Imports System.Windows.Forms

Public Class FrmAppListCategoryEditor
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub IconListBox_DrawItem(sender As System.Object, e As System.Windows.Forms.DrawItemEventArgs) Handles IconListBox.DrawItem
        e.DrawBackground()
        If e.State.HasFlag(DrawItemState.Focus) Then e.DrawFocusRectangle()
        ' The item's string name is the lookup key for the bitmap, which is drawn at its own size,
        ' offset 2 pixels into the item bounds and not scaled.
        Dim ToDrawImage As System.Drawing.Image = My.Resources.Icons.GetBitmap(CStr(Me.IconListBox.Items(e.Index)))
        e.Graphics.DrawImage(ToDrawImage, e.Bounds.X + 2, e.Bounds.Y + 2, ToDrawImage.Width, ToDrawImage.Height)
    End Sub

    Public Sub New()
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Me.SetIcon()
        Me.IconListBox.Items.AddRange(My.Resources.Icons.ListBitmapNames())
        ' The first icon starts out selected, so IconName returns a name even if the user never
        ' picks one.
        Me.IconListBox.SelectedIndex = 0
        Me.Text = My.Resources.UI.NewCategory
        Me.OK_Button.Text = My.Resources.Resources.OK
        Me.Cancel_Button.Text = My.Resources.Resources.Cancel
        Me.Label1.Text = My.Resources.UI.CategoryName
        Me.Label2.Text = My.Resources.UI.CategoryIcon
    End Sub

    Public Property CategoryName As String
        Get
            Return Me.CategoryNameTextBox.Text
        End Get
        Set(value As String)
            ' Assigning a name marks the dialog as editing an existing category.
            Me.Text = My.Resources.UI.EditCategory
            Me.CategoryNameTextBox.Text = value
        End Set
    End Property

    Public Property IconName As String
        Get
            Return CStr(Me.IconListBox.SelectedItem)
        End Get
        Set(value As String)
            ' The list selects the matching name among its listed bitmap names.
            Me.IconListBox.SelectedItem = value
        End Set
    End Property
End Class
