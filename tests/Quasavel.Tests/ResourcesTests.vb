Imports System.Windows.Forms
Imports Xunit
Imports LordaRel

''' <summary>
''' The UI's dialogs take their texts and images from the embedded .resx files when they are
''' created, and the windows open under Xvfb (run-tests.sh sets DISPLAY).
''' </summary>
Public Class ResourcesTests
    <Fact>
    Public Sub DialogsShowResourceTextsAndImages()
        Using Organize As New FrmAppListOrganizeCategories, InitType As New FrmSelectInitType, Editor As New FrmAppListCategoryEditor
            Organize.Categories = {Tuple.Create(Guid.NewGuid, "Games", "Games")}
            Organize.Show()
            InitType.Show()
            Application.DoEvents()

            ' My.Resources.UI and My.Resources.Resources: strings and bitmaps.
            Assert.Equal("Organize Categories", Organize.Text)
            Assert.Equal("&New", Find(Of Button)(Organize, "AddButton").Text)
            Assert.Equal(New Size(32, 32), Find(Of Button)(Organize, "MoveTopButton").Image.Size)
            Assert.Equal("OK", Find(Of Button)(InitType, "OK_Button").Text)
            ' The form's own .resx, read through ComponentResourceManager.
            Assert.Equal(New Size(161, 45), Find(Of PictureBox)(InitType, "MovePictureBox").Image.Size)
            ' My.Resources.Icons lists the category icons by name; the editor selects the first.
            Assert.Equal("Folder", Editor.IconName)
        End Using
    End Sub
End Class
