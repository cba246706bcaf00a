''' <summary>
''' A dialog for arranging categories, each held as a tuple of ID, name and icon name, in an
''' owner-drawn list box that is the only store of the list. A caller fills it through Categories,
''' shows the dialog, and reads Categories back in the list's current order. Add, Insert and Edit
''' each open a FrmAppListCategoryEditor dialog and change the list only when that dialog returns
''' OK. Every selection change calls SetButtonsEnable, which decides which buttons can act on the
''' current selection.
''' </summary>
Public Class FrmAppListOrganizeCategories

    ''' <summary>
    ''' クリックされたボタンと、DialogBox の結果を対応させます。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' An OK result tells whoever showed this dialog that the rearranged list should be read
        ' back.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' クリックされたボタンと、DialogBox の結果を対応させます。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Gets or sets categories.
    ''' </summary>
    ''' <returns></returns>
    Public Property Categories As Tuple(Of Guid, String, String)()
        Get
            ' Builds a new array from the items in their displayed order, so moves and edits made
            ' in the dialog are reflected; the cast fails if any item is not this tuple type.
            Return CategoryListBox.Items.Cast(Of Tuple(Of Guid, String, String)).ToArray
        End Get
        Set(ByVal value As Tuple(Of Guid, String, String)())
            ' The list is cleared first, so setting the property replaces the items rather than
            ' appending to them.
            CategoryListBox.Items.Clear()
            CategoryListBox.Items.AddRange(value)
        End Set
    End Property

#Region "MoveButtons"
    Private Sub MoveTopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveTopButton.Click
        ' Remove clears the selection, so the item is reselected afterwards. For example, A,B,C
        ' with C selected becomes C,A,B, with C still selected.
        Dim curItem = CategoryListBox.SelectedItem
        CategoryListBox.Items.Remove(curItem)
        CategoryListBox.Items.Insert(0, curItem)
        CategoryListBox.SelectedItem = curItem
    End Sub

    Private Sub MoveUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveUpButton.Click
        Dim curItem = CategoryListBox.SelectedItem
        ' The index is read before Remove, because removing the item changes SelectedIndex. With
        ' index 2 in A,B,C, C is removed and inserted at 1, giving A,C,B. The button is disabled
        ' at index 0, so it never asks for index -1.
        Dim curIndex = CategoryListBox.SelectedIndex
        CategoryListBox.Items.Remove(curItem)
        CategoryListBox.Items.Insert(curIndex - 1, curItem)
        CategoryListBox.SelectedItem = curItem
    End Sub

    Private Sub MoveDownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveDownButton.Click
        Dim curItem = CategoryListBox.SelectedItem
        ' With index 0 in A,B,C, A is removed to leave B,C and is inserted at 1, giving B,A,C. The
        ' button is disabled on the last item, so the target index never exceeds the shortened
        ' count.
        Dim curIndex = CategoryListBox.SelectedIndex
        CategoryListBox.Items.Remove(curItem)
        CategoryListBox.Items.Insert(curIndex + 1, curItem)
        CategoryListBox.SelectedItem = curItem
    End Sub

    Private Sub MoveBottomButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveBottomButton.Click
        Dim curItem = CategoryListBox.SelectedItem
        CategoryListBox.Items.Remove(curItem)
        ' Remove followed by Add places the item last, whatever its old position.
        CategoryListBox.Items.Add(curItem)
        CategoryListBox.SelectedItem = curItem
    End Sub
#End Region

#Region "EditButtons"
    ''' <summary>
    ''' Adds AppCategory to list.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        Using frmCategoryEditor As New FrmAppListCategoryEditor
            If frmCategoryEditor.ShowDialog = DialogResult.OK Then
                ' A fresh Guid gives the new category an identity apart from every existing entry;
                ' nothing is added when the editor is cancelled.
                Dim newItem = Tuple.Create(Guid.NewGuid, frmCategoryEditor.CategoryName, frmCategoryEditor.IconName)
                CategoryListBox.Items.Add(newItem)
                CategoryListBox.SelectedItem = newItem
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Inserts AppCategory to list.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InsertButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertButton.Click
        Using frmCategoryEditor As New FrmAppListCategoryEditor
            If frmCategoryEditor.ShowDialog = DialogResult.OK Then
                Dim newItem = Tuple.Create(Guid.NewGuid, frmCategoryEditor.CategoryName, frmCategoryEditor.IconName)
                ' The new item takes the selected index, so it appears just before the current
                ' selection, which moves down one place. The button is enabled only while
                ' something is selected.
                CategoryListBox.Items.Insert(CategoryListBox.SelectedIndex, newItem)
                CategoryListBox.SelectedItem = newItem
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Edits AppCategory.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EditButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        CategoryListBox.DoubleClick, EditButton.Click

        ' A double-click with nothing selected gives Nothing from DirectCast, so the method
        ' returns without opening the editor.
        Dim selected = DirectCast(CategoryListBox.SelectedItem, Tuple(Of Guid, String, String))
        If selected Is Nothing Then
            Return
        End If
        ' The editor opens pre-filled with the entry's current name and icon.
        Using frmCategoryEditor As New FrmAppListCategoryEditor With {
            .CategoryName = selected.Item2,
            .IconName = selected.Item3}

            If frmCategoryEditor.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' Tuple items are read-only, so the entry is replaced rather than changed in
                ' place; it keeps its ID, so the category keeps its apps.
                CategoryListBox.Items(CategoryListBox.SelectedIndex) =
                    Tuple.Create(selected.Item1, frmCategoryEditor.CategoryName, frmCategoryEditor.IconName)
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Deletes AppCategory from list.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        ' The item is removed only after a Yes answer.
        Dim ans = MsgBox(My.Resources.UI.ConfirmDelete, MsgBoxStyle.YesNo)
        If ans = MsgBoxResult.Yes Then
            Dim curIndex = CategoryListBox.SelectedIndex
            CategoryListBox.Items.RemoveAt(CategoryListBox.SelectedIndex)
            ' If the last item was removed, the old index now equals Count, so selection steps
            ' back one place. For example, deleting index 2 of three selects index 1. Deleting the
            ' only item gives -1, which clears the selection and disables the buttons.
            If curIndex = CategoryListBox.Items.Count Then
                curIndex -= 1
            End If
            CategoryListBox.SelectedIndex = curIndex
        End If
    End Sub
#End Region

#Region "Others"
    ''' <summary>
    ''' Draws CategoryList's item.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CategoryListBox_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles CategoryListBox.DrawItem
        ' 枠内の背景の描画
        e.DrawBackground()

        ' アイテムがフォーカスを持っている場合は
        ' フォーカス枠を描画している
        If e.State.HasFlag(DrawItemState.Focus) Then
            e.DrawFocusRectangle()
        End If

        ' オリジナルの描画
        If e.Index >= 0 Then
            ' Index is -1 when there is no item to draw, so the guard skips the icon and the text.
            Dim item = DirectCast(CategoryListBox.Items(e.Index), Tuple(Of Guid, String, String))
            ' The icon is looked up by the name stored in the tuple's third item and drawn at its
            ' natural size, inset by 2 pixels.
            Dim img = My.Resources.Icons.GetBitmap(item.Item3)
            e.Graphics.DrawImage(img, e.Bounds.X + 2, e.Bounds.Y + 2, img.Width, img.Height)
            ' Ceiling rounds the measured height up to whole pixels. The text starts 36 pixels
            ' right of the row's left edge and is centred in a 36-pixel band: a height of 16 gives
            ' a top of Y + 10.
            Dim measuredString = Size.Ceiling(e.Graphics.MeasureString(item.Item2, Font))
            Using TextBrush As New SolidBrush(ForeColor)
                e.Graphics.DrawString(item.Item2, Font, TextBrush, e.Bounds.X + 36, e.Bounds.Y + (36 - measuredString.Height) / 2, StringFormat.GenericTypographic)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Changes buttons' status via category's selection status.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CategoryListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CategoryListBox.SelectedIndexChanged
        SetButtonsEnable()
    End Sub

    ''' <summary>
    ''' Changes buttons' status via category's selection status.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetButtonsEnable()
        ' With no selection only Add stays usable, because every other button acts on the selected
        ' item.
        If CategoryListBox.SelectedIndex = -1 Then
            InsertButton.Enabled = False
            EditButton.Enabled = False
            DeleteButton.Enabled = False
            MoveTopButton.Enabled = False
            MoveUpButton.Enabled = False
            MoveDownButton.Enabled = False
            MoveBottomButton.Enabled = False
        Else
            InsertButton.Enabled = True
            EditButton.Enabled = True
            DeleteButton.Enabled = True
            MoveTopButton.Enabled = True
            ' Up is disabled at the top and Down at the bottom. With three items and index 2, Down
            ' is off because 2 < 2 is false; with a single item both are off.
            MoveUpButton.Enabled = CategoryListBox.SelectedIndex > 0
            MoveDownButton.Enabled = CategoryListBox.SelectedIndex < CategoryListBox.Items.Count - 1
            MoveBottomButton.Enabled = True
        End If
    End Sub
#End Region

    ''' <summary>
    ''' InitializeComponent runs first, because the controls must exist before their images and
    ''' texts can be set.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.SetIcon()
        ' The arrow images come from resources rather than from the designer.
        MoveTopButton.Image = My.Resources.Resources.MoveTop
        MoveUpButton.Image = My.Resources.Resources.MoveUp
        MoveDownButton.Image = My.Resources.Resources.MoveDown
        MoveBottomButton.Image = My.Resources.Resources.MoveBottom

        ' The window title and button captions come from resource strings, so they follow the
        ' resources in use.
        Text = My.Resources.UI.OrganizeCategories
        OK_Button.Text = My.Resources.Resources.OK
        Cancel_Button.Text = My.Resources.Resources.Cancel
        AddButton.Text = My.Resources.Resources.NewText
        InsertButton.Text = My.Resources.Resources.Insert
        EditButton.Text = My.Resources.Resources.Edit
        DeleteButton.Text = My.Resources.Resources.Delete
    End Sub

End Class
