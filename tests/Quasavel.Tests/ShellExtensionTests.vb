Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Xunit
Imports Quasavel.IPCCore
Imports Quasavel.Win32
Imports Quasavel.Shell.Extension

''' <summary>
''' The shell extension as Explorer drives it (examples/Explorer does the same), against the
''' service stand-in.
''' </summary>
Public Class ShellExtensionTests
    Private Shared ReadOnly DocumentsId As New Guid("838014b0-673f-42c4-adbf-5f9300c11b68")

    Private Shared Function Create(Of T As New)(ByVal ParamArray Paths As String()) As T
        Dim Extension As New T
        DirectCast(Extension, IShellExtInit).Initialize(IntPtr.Zero, New Global.Explorer.Explorer.DropFilesDataObject(Paths), IntPtr.Zero)
        Return Extension
    End Function

    Private Shared Sub Invoke(ByVal Menu As IContextMenu, ByVal Verb As ContextMenuItem)
        Dim Info As New CMINVOKECOMMANDINFO With {.lpVerb = Verb}
        Info.cbSize = Marshal.SizeOf(Info)
        Dim InfoPtr As IntPtr = Marshal.AllocHGlobal(Info.cbSize)
        Marshal.StructureToPtr(Info, InfoPtr, False)
        Menu.InvokeCommand(InfoPtr)
        Marshal.FreeHGlobal(InfoPtr)
    End Sub

    <Fact>
    Public Sub RegAsmRegistersAndUnregistersTheHandlers()
        Dim Extension As String = Path.Combine(StandIn.Folder, "Quasavel.Shell.Extension.dll")
        Dim Keys As String() = {"HKEY_CLASSES_ROOT\*\shellex\ContextMenuHandlers\Quasavel Shell Context Menu Extention",
                                "HKEY_CLASSES_ROOT\Folder\shellex\PropertySheetHandlers\Quasavel Shell Property Extention",
                                "HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers\Quasavel Overlay Icon"}

        Assert.Equal(0, Global.RegAsm.RegAsm.Main({"/silent", "/nologo", Extension, "/codebase"}))
        Assert.Equal({"{34D8103C-0551-440a-85FF-DEFD0B43F43A}", "{B8BF57F8-238F-429E-AFBD-17045F3D0637}", "{5D0FC981-D9EB-41f2-A419-9477F1429F38}"}, Keys.Select(Function(Key) CStr(Registry.GetValue(Key, "", Nothing))))
        Assert.Equal("Quasavel Shell Property Extention", Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", "{B8BF57F8-238F-429E-AFBD-17045F3D0637}", Nothing))

        Assert.Equal(0, Global.RegAsm.RegAsm.Main({"/silent", "/nologo", "/unregister", Extension, "/codebase"}))
        Assert.All(Keys, Sub(Key) Assert.Null(Registry.GetValue(Key, "", Nothing)))
        Assert.Null(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", "{B8BF57F8-238F-429E-AFBD-17045F3D0637}", Nothing))
    End Sub

    <Fact>
    Public Sub OneSharingGivesItsUrlAndSeveralAreRemovedThroughTheList()
        Using Service As New StandIn
            Dim Pictures As String = Directory.CreateDirectory(Path.Combine(Service.Root, "Pictures")).FullName
            Dim Menu As ContextMenuExtension = Create(Of ContextMenuExtension)(Pictures)
            ' The paths are not on the virtual disk (drive Q:), so no item is added to the menu.
            Assert.Equal(0, Menu.QueryContextMenu(User32.CreatePopupMenu(), 0, 1, 100, CMF.NORMAL))

            Invoke(Menu, ContextMenuItem.CopyURLItem)
            Assert.Equal("https://www.filesharing.example/demo/Live/Home/Camera/Pictures", Clipboard.GetText)

            ChannelHelper.NewSharing({Pictures}, {New Object() {DocumentsId, "demo", "Home"}})
            Dim Listed As ListViewItem() = Nothing
            Using New ModalAnswer(Function(Window)
                                      If TypeOf Window IsNot FrmRemoveSharing Then Return ModalAnswer.MessageBox(Window, DialogResult.Yes)
                                      Listed = Window.Find(Of ListView)("RemoveSharingListView").Items.Cast(Of ListViewItem).ToArray
                                      Window.Find(Of Button)("OK_Button").PerformClick()
                                      Return True
                                  End Function)
                Invoke(Menu, ContextMenuItem.RemoveSharingItem)
            End Using

            ' The physical folder's sharing is greyed and left; the other is ticked and removed.
            Dim Physical As ListViewItem = Listed.Single(Function(Item) Item.SubItems(3).Text = "Home/Camera/Pictures")
            Assert.Equal(Color.Gray, Physical.ForeColor)
            Assert.False(Physical.Checked)
            Assert.True(Listed.Single(Function(Item) Item IsNot Physical).Checked)
            Assert.Equal({"Home/Camera/Pictures"}, ChannelHelper.SharingList({Pictures}).Select(Function(Info) Info.SharePath))
        End Using
    End Sub

    <Fact>
    Public Sub NewSharingNumbersRepeatedFolderNamesAndShares()
        Dim Offline As FrmNewSharing
        Using Service As New StandIn
            Service.SignIn()
            Dim Report As String = Directory.CreateDirectory(Path.Combine(Service.Root, "Report")).FullName
            ' Signed in, the machine counts as initialized, so the menu opens the dialog and does
            ' not start the user interface.
            Assert.True(ChannelHelper.IsInitialized)
            Dim Created As New List(Of String)
            ' The dialog that the menu's new sharing opens (InvokeCommand shows it modally).
            Using Dialog As New FrmNewSharing({Report})
                Dialog.Show()
                Dim Tree As TreeView = Dialog.Find(Of TreeView)("PathTreeView")
                Dim Documents As TreeNode = Tree.Nodes("demo").Nodes("Home").Nodes("Documents")
                For Each Attempt As Integer In {1, 2}
                    Tree.SelectedNode = Documents
                    Dialog.Find(Of Button)("CreateFolderButton").PerformClick()
                    Created.Add(Tree.SelectedNode.Text)
                Next
                ' A label edit left with its text unchanged gives no label: no rename is asked
                ' for, so no message shows.
                Dim Texts As New List(Of String)
                Using New ModalAnswer(Function(Window) ModalAnswer.MessageBox(Window, DialogResult.OK, Texts))
                    Tree.SelectedNode.BeginEdit()
                    Tree.SelectedNode.EndEdit(False)
                End Using
                Assert.Empty(Texts)
                Dialog.Find(Of Button)("OK_Button").PerformClick()
                WaitFor(Function() Dialog.DialogResult = DialogResult.OK)
            End Using

            Assert.Equal({"New Folder", "New Folder (1)"}, Created)
            Assert.Equal("Home/Documents/New Folder (1)/Report", ChannelHelper.SharingList({Report}).Single.SharePath)
            Offline = New FrmNewSharing({Report})
        End Using

        ' The service has stopped since the dialog opened: OK tells the user, and the dialog stays.
        Using Offline
            Offline.Show()
            Dim Tree As TreeView = Offline.Find(Of TreeView)("PathTreeView")
            Tree.SelectedNode = Tree.Nodes("demo").Nodes("Home").Nodes("Documents")
            Dim Texts As New List(Of String)
            Using New ModalAnswer(Function(Window) ModalAnswer.MessageBox(Window, DialogResult.OK, Texts))
                Offline.Find(Of Button)("OK_Button").PerformClick()
            End Using
            Assert.Contains(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected, Texts.Single)
            Assert.NotEqual(DialogResult.OK, Offline.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub PropertyPageListsTheSharingsOfAFileOrUnderAFolder()
        Using Service As New StandIn
            Dim Pictures As String = Directory.CreateDirectory(Path.Combine(Service.Root, "Pictures")).FullName
            Dim Pages As New List(Of IntPtr)
            Dim AddPage As New FNADDPROPSHEETPAGE(Function(Page, lParam)
                                                      Pages.Add(Page)
                                                      Return True
                                                  End Function)

            For Each Selected As String In {Pictures, Service.Root}
                Assert.Equal(HRESULT.S_OK, Create(Of PropertySheetExtension)(Selected).AddPages(Marshal.GetFunctionPointerForDelegate(AddPage), IntPtr.Zero))
            Next

            Dim Controls As Control() = Pages.Select(Function(Page) DirectCast(DirectCast(Marshal.PtrToStructure(Page, GetType(PROPSHEETPAGE)), PROPSHEETPAGE).pfnDlgProc.Target, Control)).ToArray
            Dim Shared1 As ListViewItem = Controls(0).Find(Of ListView)("FileListView").Items.Cast(Of ListViewItem).Single
            Assert.Equal({"demo", "Home", "Home/Camera/Pictures"}, Shared1.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(SubItem) SubItem.Text))
            Assert.Equal({Pictures}, Controls(1).Find(Of ListBox)("PathListBox").Items.Cast(Of String))
        End Using
    End Sub

    <Fact>
    Public Sub OverlayMarksSharedPathsOnly()
        Dim Overlay As New OverlayIconExtension, Pictures As String
        Using Service As New StandIn
            Pictures = Directory.CreateDirectory(Path.Combine(Service.Root, "Pictures")).FullName
            Assert.Equal(HRESULT.S_OK, Overlay.IsMemberOf(Pictures, 0))
            Assert.Equal(HRESULT.S_FALSE, Overlay.IsMemberOf(Service.Root, 0))
        End Using
        Assert.Equal(HRESULT.S_FALSE, Overlay.IsMemberOf(Pictures, 0))
    End Sub

    ''' <summary>
    ''' The values are those the service installer writes after installing into C:\Q (its
    ''' OnAfterInstall cannot run here: Mono has no ServiceController).
    ''' </summary>
    <Fact>
    Public Sub InstalledValuesReachTheOverlayAndTheInstallPath()
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Quasavel\Live", "OverlayIcon", "C:\Q\OverlayIcon.ico")
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Quasavel\Live", "FileList", "C:\Q\FileList.ini")

        Dim Overlay As New OverlayIconExtension
        Dim IconFile As IntPtr = Marshal.AllocHGlobal(260 * 2), Index As Integer = -1, Flags As ISIOI, Priority As Integer = -1
        Assert.Equal(HRESULT.S_OK, Overlay.GetOverlayInfo(IconFile, 260, Index, Flags))
        Assert.Equal("C:\Q\OverlayIcon.ico", Marshal.PtrToStringUni(IconFile))
        Assert.Equal(ISIOI.ISIOI_ICONFILE Or ISIOI.ISIOI_ICONINDEX, Flags)
        Assert.Equal(HRESULT.S_OK, Overlay.GetPriority(Priority))
        Assert.Equal(0, Priority)
        Assert.Equal("C:\Q\", Global.Quasavel.Shell.Environment.RegistryInfo(Global.Quasavel.Shell.Environment.RegistryInfoType.InstallPath))
    End Sub
End Class
