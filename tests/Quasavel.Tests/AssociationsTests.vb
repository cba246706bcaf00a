Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit
Imports LordaRel
Imports Quasavel.IPCCore

Public Class AssociationsTests

    <Fact>
    Public Sub FrmSetAssociationsTicksTypesWithoutAWorkingDefaultAndSavesTheTicked()
        Dim Suite As New Channel.OpenWithAppWithExtensions With {.AppName = "QowSuite", .Description = "Qow Suite", .CompanyName = "Qow Works",
            .FileDescription = "Qow Document", .ExecutablePath = "\qow.exe", .Command = """%1""", .Extensions = {"QOX", "qow", "*"}}
        Dim Answers As New ServiceAnswers With {.OpenActions = New Channel.AppOpenActionsWithExtensions With {.AppName = "Qow Suite", .OpenWithAppWithExtensions = {Suite}}}
        Using Seed As New OpenWithRegistry, Service As New ServiceDomain(Answers), Form As New FrmSetAssociations("QowSuite")
            Dim Extensions As ListView = CType(Form.Controls.Find("ExtensionListView", True).Single, ListView)
            Dim SelectAll As CheckBox = CType(Form.Controls.Find("SelectAllCheckBox", True).Single, CheckBox)
            ServiceDomain.ShowUntil(Form, Function() Form.ExtensionsCount = 2)

            ' ".qow" opens with Qow Editor, so it starts unticked; ".qox" has no program and is ticked.
            ' Qow Editor's icon file is missing: its row shows the generic image.
            Dim Items As ListViewItem() = Extensions.Items.Cast(Of ListViewItem).ToArray
            Assert.Equal({".qow", ".qox"}, Items.Select(Function(Item) Item.Text))
            Assert.Equal({False, True}, Items.Select(Function(Item) Item.Checked))
            Assert.Equal({"Qow Document", "Qow Editor", "Qow Suite"}, Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(SubItem) SubItem.Text))
            ' Select All starts ticked, set before the rows. It ticks every row; unticking a row clears
            ' it without resetting the other rows.
            Assert.True(SelectAll.Checked)
            SelectAll.Checked = False
            SelectAll.Checked = True
            Assert.Equal({True, True}, Items.Select(Function(Item) Item.Checked))
            Items(0).Checked = False
            Assert.False(SelectAll.Checked)
            Assert.Equal({False, True}, Items.Select(Function(Item) Item.Checked))

            CType(Form.Controls.Find("SaveButton", True).Single, Button).PerformClick()

            Assert.Equal("Quasavel.AssocFile.qox", Registry.CurrentUser.OpenSubKey("Software\Classes\.qox").GetValue(Nothing))
            Assert.Equal("""Q:\$Apps\QowSuite\qow.exe"" ""%1""", Registry.CurrentUser.OpenSubKey("Software\Classes\Quasavel.AssocFile.qox\shell\open\command").GetValue(Nothing))
            Assert.Null(Registry.CurrentUser.OpenSubKey("Software\Classes\.qow"))
        End Using
    End Sub
End Class
