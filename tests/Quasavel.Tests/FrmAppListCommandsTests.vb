Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit
Imports Quasavel.IPCCore
Imports Quasavel.Win32
Imports LordaRel
Imports LordaRel.FrmAppList

''' <summary>
''' FrmAppList's commands and menus against the service stand-in, signed in as demo: collecting into
''' categories, deleting from one, organizing them, shortcuts in each location, sharing, running.
''' </summary>
Public Class FrmAppListCommandsTests

#Region "Helpers"

    Private Shared Function List(ByVal Form As FrmAppList) As ClassificationBase()
        Return Field(Of ClassificationBase())(Form, "_ClassificationList")
    End Function

    ''' <summary>
    ''' Signs the stand-in in as demo, then shows the window until its Customize view has loaded.
    ''' </summary>
    Private Shared Function OpenWindow() As FrmAppList
        Dim Service = Channel.GetChannel()
        Service.OnUILogin(Process.GetCurrentProcess.Id, System.Text.Encoding.UTF8.GetBytes("demo:demo-password"))
        Service.OnVirtualDiskLogin(Process.GetCurrentProcess.Id, False, Channel.AppListType.ServerList)
        Dim Form As New FrmAppList()
        Form.Show()
        WaitFor(Function() List(Form) IsNot Nothing)
        Return Form
    End Function

    ''' <summary>
    ''' Selects the app in the classification and opens its menu, as a right click does.
    ''' </summary>
    Private Shared Function OpenAppMenu(ByVal Form As FrmAppList, ByVal ClassificationIndex As Integer, ByVal EnglishName As String) As App
        Dim App = List(Form)(ClassificationIndex).Apps.Single(Function(a) a.EnglishName = EnglishName)
        Invoke(Form, "SetSelectedApp", App, ClassificationIndex)
        Invoke(Form, "ShowAppContextMenu", App, ClassificationIndex)
        Return App
    End Function

    Private Shared Function Item(ByVal Form As FrmAppList, ByVal Name As String) As ToolStripMenuItem
        Return Field(Of ToolStripMenuItem)(Form, Name)
    End Function

    ''' <summary>
    ''' The service's categories, each "Caption:EnglishName,EnglishName".
    ''' </summary>
    Private Shared Function ServiceCategories() As String()
        Return Channel.GetChannel().OnGetAppList(0, 0).Select(Function(c) c.Caption & ":" & String.Join(",", c.Apps.Select(Function(a) a.Item1.EnglishName).OrderBy(Function(n) n))).ToArray
    End Function

    ''' <summary>
    ''' The target of a .lnk: LinkInfo's LocalBasePath (the link has no ID list).
    ''' </summary>
    Private Shared Function ReadLinkTarget(ByVal LinkPath As String) As String
        Dim Data = File.ReadAllBytes(LinkPath)
        Dim LinkInfo As Integer = &H4C
        Dim Start As Integer = LinkInfo + BitConverter.ToInt32(Data, LinkInfo + 16)
        Return System.Text.Encoding.Default.GetString(Data, Start, Array.IndexOf(Data, CByte(0), Start) - Start)
    End Function

#End Region

    <Fact>
    Public Sub CollectOffersTheOtherCategoriesAndAddsTheAppToThePickedOnes()
        Using Service As New StandIn, Form = OpenWindow()
            Dim Offered As String() = Nothing
            Using New ModalAnswer(Function(Box)
                                      If TypeOf Box IsNot FrmAppListCategorySelector Then Return False
                                      Dim Categories = Box.Find(Of ListView)("CategoryListView")
                                      Offered = Categories.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray
                                      Categories.Items(0).Checked = True
                                      Box.Find(Of Button)("OK_Button").PerformClick()
                                      Return True
                                  End Function)
                Dim Arc = OpenAppMenu(Form, 1, "ArchiveKit")
                Assert.True(Item(Form, "InfoClassificationStripMenuItem").Visible)
                Item(Form, "InfoClassificationStripMenuItem").PerformClick()
                ' ArchiveKit is in Work: only Favourites is offered; it stays in Work as well.
                Assert.Equal({"Favourites"}, Offered)
                Assert.Equal({"Favourites:ArchiveKit,TextPad", "Work:ArchiveKit,TextPad"}, ServiceCategories())
                Assert.Equal({"Work", "Favourites"}, Arc.CustomizeCategories.Select(Function(c) c.LocalName))
                ' The window shows the same four categories, Favourites now with ArchiveKit.
                Assert.Equal({"Recently used", "All", "Favourites", "Work"}, List(Form).Select(Function(c) c.LocalName))
                Assert.Contains(Arc, List(Form)(2).Apps)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DeleteIsOfferedInTheUsersCategoriesAndTakesTheAppOutOfThatOne()
        Using Service As New StandIn, Form = OpenWindow(), Answer As New ModalAnswer(Function(Box) ModalAnswer.MessageBox(Box, Windows.Forms.DialogResult.Yes))
            ' Once run, TextPad is in Recently used (0) too; there and in All (1) neither menu nor command bar offers Delete.
            Dim All = OpenAppMenu(Form, 1, "TextPad")
            Item(Form, "InfoRunAsExecuteStripMenuItem").PerformClick()
            For Each Index In {0, 1}
                OpenAppMenu(Form, Index, "TextPad")
                Assert.False(Item(Form, "CommandDeleteStripMenuItem").Visible)
                Assert.Equal(Rectangle.Empty, Invoke(Form, "GetCommandDeleteButtonPosition"))
            Next
            Dim Pad = OpenAppMenu(Form, 2, "TextPad")
            Assert.True(Item(Form, "CommandDeleteStripMenuItem").Visible)
            Assert.NotEqual(Rectangle.Empty, Invoke(Form, "GetCommandDeleteButtonPosition"))
            ' The hovered classification counts, while the pointer is on an app.
            Invoke(Form, "SetMouseOnApp", All, 1)
            Assert.Equal(Rectangle.Empty, Invoke(Form, "GetCommandDeleteButtonPosition"))
            Item(Form, "CommandDeleteStripMenuItem").PerformClick()
            Assert.Empty(List(Form)(2).Apps)
            Assert.Equal({"Work"}, Pad.CustomizeCategories.Select(Function(c) c.LocalName))
            Assert.Equal({"Favourites:", "Work:ArchiveKit,TextPad"}, ServiceCategories())
        End Using
    End Sub

    <Fact>
    Public Sub OrganizedCategoriesGoToTheServiceAndAnEditedOneKeepsItsApps()
        Using Service As New StandIn, Form = OpenWindow()
            Using New ModalAnswer(Function(Box)
                                      If TypeOf Box Is FrmAppListCategoryEditor Then
                                          Box.Find(Of TextBox)("CategoryNameTextBox").Text = "Jobs"
                                          Box.Find(Of Button)("OK_Button").PerformClick()
                                          Return True
                                      End If
                                      If TypeOf Box IsNot FrmAppListOrganizeCategories Then Return False
                                      Box.Find(Of ListBox)("CategoryListBox").SelectedIndex = 1
                                      Box.Find(Of Button)("MoveTopButton").PerformClick()
                                      Box.Find(Of Button)("EditButton").PerformClick()
                                      Box.Find(Of Button)("OK_Button").PerformClick()
                                      Return True
                                  End Function)
                Item(Form, "OrganizeCategoriesToolStripMenuItem").PerformClick()
            End Using
            Assert.Equal({"Jobs:ArchiveKit,TextPad", "Favourites:TextPad"}, ServiceCategories())
            WaitFor(Function() List(Form).Length = 4 AndAlso List(Form)(2).LocalName = "Jobs")
            Assert.Equal(2, List(Form)(2).Apps.Length)
        End Using
    End Sub

    <Fact>
    Public Sub ShortcutsAreWrittenInEachLocationAndReplacedOnlyWhenAgreed()
        Dim Config = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
        Dim Desktop = Path.Combine(Config, "Desktop"), Browsed = Path.Combine(Config, "Browsed")
        Directory.CreateDirectory(Browsed)
        File.WriteAllText(Path.Combine(Config, "user-dirs.dirs"), String.Format("XDG_DESKTOP_DIR=""{0}""", Desktop))
        Dim OldConfig = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Config)
        Try
            Using Service As New StandIn, Form = OpenWindow()
                Dim Pad = List(Form)(1).Apps.Single(Function(a) a.EnglishName = "TextPad")
                Invoke(Form, "SetSelectedApp", Pad, 1)
                Invoke(Form, "CreateShortCut", Pad, Pad.Shortcuts(1))
                Dim Answer As Windows.Forms.DialogResult = Windows.Forms.DialogResult.No
                Using New ModalAnswer(Function(Box)
                                          If Box.GetType.Name = "MessageBoxForm" Then Return ModalAnswer.MessageBox(Box, Answer)
                                          Box.DialogResult = Windows.Forms.DialogResult.OK
                                          Return True
                                      End Function)
                    Field(Of FolderBrowserDialog)(Form, "SaveShortcutDialog").SelectedPath = Browsed
                    Dim Locations = {
                        Tuple.Create("DesktopToolStripMenuItem", Desktop),
                        Tuple.Create("StartMenuToolStripMenuItem", Path.Combine(Config, "Microsoft", "Windows", "Start Menu", "Programs")),
                        Tuple.Create("QuickLaunchToolStripMenuItem", Path.Combine(Config, "Microsoft", "Internet Explorer", "Quick Launch")),
                        Tuple.Create("PinToolStripMenuItem", Path.Combine(Config, "Microsoft", "Internet Explorer", "Quick Launch", "User Pinned", "TaskBar")),
                        Tuple.Create("BrowseToolStripMenuItem", Browsed)}
                    For Each Place In Locations
                        Item(Form, Place.Item1).PerformClick()
                        Assert.Equal("Q:\$Apps\TextPad\Program\Spell.exe", ReadLinkTarget(Path.Combine(Place.Item2, "Spell Checker.lnk")))
                    Next
                    ' An existing shortcut stays unless the user agrees to replace it.
                    Dim Link = Path.Combine(Desktop, "Spell Checker.lnk")
                    File.WriteAllText(Link, "mine")
                    Item(Form, "DesktopToolStripMenuItem").PerformClick()
                    Assert.Equal("mine", File.ReadAllText(Link))
                    Answer = Windows.Forms.DialogResult.Yes
                    Item(Form, "DesktopToolStripMenuItem").PerformClick()
                    Assert.Equal("Q:\$Apps\TextPad\Program\Spell.exe", ReadLinkTarget(Link))
                End Using
            End Using
        Finally
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", OldConfig)
            Directory.Delete(Config, True)
        End Try
    End Sub

    <Fact>
    Public Sub ShareItemsOpenPlurkAndFacebookWithTheAppsPage()
        Using Service As New StandIn, Form = OpenWindow()
            OpenAppMenu(Form, 1, "TextPad")
            Item(Form, "InfoShareStripMenuItem").PerformClick()
            Dim Share = Field(Of ContextMenuStrip)(Form, "ShareContextMenuStrip")
            Assert.Equal("http://www.plurk.com/m?content=https%3A%2F%2Fapps.vendor.example%2FTextPad%2F+(TextPad)&qualifier=shares", Share.Items("Plurk").Tag)
            Assert.Equal("https://www.facebook.com/share.php?src=bm&u=https%3A%2F%2Fapps.vendor.example%2FTextPad%2F&v=3", Share.Items("Facebook").Tag)
        End Using
    End Sub

    <Fact>
    Public Sub ProviderSwitchGoesToTheServiceAndIsShownChecked()
        Using Service As New StandIn, Form = OpenWindow()
            Item(Form, "LocalProviderToolStripMenuItem").PerformClick()
            Assert.Equal(Channel.AppListType.LocalList, Channel.GetChannel().OnGetAppListType(0))
            Dim Setting = Field(Of ContextMenuStrip)(Form, "SettingContextMenuStrip")
            Setting.Show(Form, Point.Empty)
            Assert.True(Item(Form, "LocalProviderToolStripMenuItem").Checked)
            Assert.False(Item(Form, "NetworkProviderToolStripMenuItem").Checked)
            Setting.Close()
            WaitFor(Function() List(Form) IsNot Nothing)
        End Using
    End Sub

    <Fact>
    Public Sub RunningFromTheMenuRecordsTheAppAndAStartFailureStaysInRunProcess()
        Using Service As New StandIn, Form = OpenWindow()
            OpenAppMenu(Form, 1, "ArchiveKit")
            Item(Form, "InfoRunAsExecuteStripMenuItem").PerformClick()
            Assert.Equal("ArchiveKit", List(Form)(0).Apps(0).EnglishName)
        End Using
        ' The virtual disk's path does not resolve here: the start fails, and RunProcess says so.
        Assert.Null(Helper.RunProcess("Q:\$Apps\ArchiveKit\ArchiveKit.exe", True))
    End Sub

End Class
