Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class DialogsTests

    <Fact>
    Public Sub HScrollBarScalesTheValueToThumbPixels()
        Dim Bar As New LordaRel.HScrollBar With {.Width = 250}
        Dim Thumb As Control = Bar.Controls("BarPanel")
        Dim Changes As Integer
        AddHandler Bar.ValueChange, Sub(sender, e) Changes += 1

        ' Larger than the 200-pixel track times 10: 25 per pixel, and the thumb keeps 250 - 200.
        Bar.MaximumValue = 5000
        Assert.Equal(50, Thumb.Width)
        Bar.Value = 60
        Assert.Equal(3, Thumb.Left)
        Assert.Equal(75, Bar.Value)
        Assert.Equal(2, Changes)
        Bar.Value = 99999
        Assert.Equal(5000, Bar.Value)
        Assert.Equal(200, Thumb.Left)

        ' Smaller: 10 per pixel, a 150-pixel thumb pulled back inside the track.
        Bar.MaximumValue = 1000
        Assert.Equal(150, Thumb.Width)
        Assert.Equal(100, Thumb.Left)
        Assert.Equal(1000, Bar.Value)
        Bar.Value = -5
        Assert.Equal(0, Bar.Value)
        Assert.Equal(0, Thumb.Left)
    End Sub

    ''' <summary>
    ''' Presses OK on a shown FrmSelectPath; a message box it opens is closed and its text returned.
    ''' </summary>
    Private Shared Function PressOK(ByVal Dialog As LordaRel.FrmSelectPath) As String
        Dim Texts As New List(Of String)
        Using New ModalAnswer(Function(Window) ModalAnswer.MessageBox(Window, DialogResult.OK, Texts))
            Dialog.AcceptButton.PerformClick()
        End Using
        Return Texts.SingleOrDefault
    End Function

    <Fact>
    Public Sub FrmSelectPathClosesWithOKOnlyForAPathThatFitsItsMode()
        Dim Folder As String = Path.Combine(Path.GetTempPath, "SelectPath" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "a.txt"), "a")
        Dim Cases = {
            Tuple.Create(LordaRel.FrmSelectPath.SelectPathType.Folder, Path.Combine(Folder, "missing"), Folder),
            Tuple.Create(LordaRel.FrmSelectPath.SelectPathType.SaveFile, Path.Combine(Folder, "missing", "b.txt"), Path.Combine(Folder, "b.txt")),
            Tuple.Create(LordaRel.FrmSelectPath.SelectPathType.LoadFile, Path.Combine(Folder, "b.txt"), Path.Combine(Folder, "a.txt"))}
        For Each Item In Cases
            Using Dialog As New LordaRel.FrmSelectPath(Item.Item2, True, "Text|*.txt", Item.Item1)
                Dim PathBox As TextBox = CType(Dialog.Controls.Find("PathTextBox", True).Single, TextBox)
                Dialog.Show()
                Application.DoEvents()

                Dim Message As String = PressOK(Dialog)
                Dim Expected As String = If(Item.Item1 = LordaRel.FrmSelectPath.SelectPathType.LoadFile, LordaRel.My.Resources.UI.FileNotExisted, LordaRel.My.Resources.UI.FolderNotExisted)
                Assert.Equal(Expected, Message)
                Assert.True(Dialog.Visible)
                Assert.Equal(DialogResult.None, Dialog.DialogResult)

                PathBox.Text = Item.Item3
                Assert.Null(PressOK(Dialog))
                Assert.Equal(DialogResult.OK, Dialog.DialogResult)
                Assert.Equal(Item.Item3, Dialog.Path)
            End Using
        Next

        ' In save mode an empty path has no folder: the box shows the error and OK the message.
        Using Dialog As New LordaRel.FrmSelectPath(Path.Combine(Folder, "b.txt"), False, "Text|*.txt", LordaRel.FrmSelectPath.SelectPathType.SaveFile)
            Dim PathBox As TextBox = CType(Dialog.Controls.Find("PathTextBox", True).Single, TextBox)
            Dialog.Show()
            PathBox.Text = String.Empty
            Assert.Equal(LordaRel.My.Resources.UI.FolderNotExisted, Field(Of ErrorProvider)(Dialog, "ErrorProvider").GetError(PathBox))
            Assert.Equal(LordaRel.My.Resources.UI.FolderNotExisted, PressOK(Dialog))
            Assert.Equal(DialogResult.None, Dialog.DialogResult)
        End Using
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub FrmInputBoxCaptionIsItsTitleAndTheBoxStartsEmpty()
        Using Dialog As New LordaRel.FrmInputBox
            ' Text is the input box; Mono keeps the caption in the Control's field text.
            Assert.Equal(String.Empty, Dialog.Text)
            Assert.Equal(LordaRel.My.Resources.UI.InputBoxText, GetType(Control).GetField("text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Dialog))
        End Using
    End Sub

    <Fact>
    Public Sub FrmAppListRatingTakesTheClickedStarAsTheScore()
        Using Dialog As New LordaRel.FrmAppListRating With {.Score = 2}
            Dim Star As PictureBox = CType(Dialog.Controls.Find("StarPictureBox4", True).Single, PictureBox)
            Star.GetType.GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Star, {EventArgs.Empty})
            Assert.Equal(4, Dialog.Score)
        End Using
    End Sub
End Class
