''' <summary>
''' Lists categories, each (ID, name, icon name, checked), with their icons and check boxes;
''' SelectedCategories returns the checked ones.
''' </summary>
Public Class FrmAppListCategorySelector

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The checked categories in list order, each with True as its fourth item.
    ''' </summary>
    Public ReadOnly Property SelectedCategories As Tuple(Of Guid, String, String, Boolean)()
        Get
            Return CategoryListView.Items.Cast(Of ListViewItem).Where(Function(Item) Item.Checked).Select(Function(Item)
                                                                                                            Dim Category = DirectCast(Item.Tag, Tuple(Of Guid, String, String, Boolean))
                                                                                                            Return Tuple.Create(Category.Item1, Category.Item2, Category.Item3, True)
                                                                                                        End Function).ToArray
        End Get
    End Property

    Public Sub New(ByVal Categories As Tuple(Of Guid, String, String, Boolean)())
        InitializeComponent()

        Me.SetIcon()
        Text = My.Resources.UI.Classification
        OK_Button.Text = My.Resources.Resources.OK
        Cancel_Button.Text = My.Resources.Resources.Cancel

        ' A category without an icon, or with a name Icons.resx lacks, shows none.
        For Each Category In Categories
            Dim Icon As Bitmap = If(String.IsNullOrEmpty(Category.Item3), Nothing, My.Resources.Icons.GetBitmap(Category.Item3))
            If Icon IsNot Nothing AndAlso Not IconImageList.Images.ContainsKey(Category.Item3) Then IconImageList.Images.Add(Category.Item3, Icon)
            CategoryListView.Items.Add(New ListViewItem(Category.Item2, If(Icon Is Nothing, String.Empty, Category.Item3)) With {.Checked = Category.Item4, .Tag = Category})
        Next
    End Sub

    Private Sub CategoryListView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles CategoryListView.Resize
        NameColumnHeader.Width = CategoryListView.ClientSize.Width
    End Sub

End Class
