Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit
Imports LordaRel
Imports Quasavel.IPCCore

''' <summary>
''' Fills Mono's emulated registry with the keys OpenWithList reads for the made-up extension
''' ".qow", pointing at executables made in a temporary "Program Files" folder, and removes them
''' again. HKCR lives under MONO_REGISTRY_PATH, HKCU under $HOME/.mono/registry.
''' </summary>
Friend Class OpenWithRegistry
    Implements IDisposable

    Public Const Ext As String = ".qow"
    Private Const FileExts As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\"
    Private Shared ReadOnly ClassesRootKeys As String() = {Ext, "QowFile", "QowFile.Old", "QowFile.2", "QowGone",
        "Applications\qowview.exe", "Applications\qowplay.exe", "Applications\qowother.exe", "Applications\qowhidden.exe",
        "Applications\qowgone.exe", "Applications\qowopen.sh", "Applications\qowenv.exe", "Applications\qowtwin1.exe",
        "Applications\qowtwin2.exe", "Applications\qowslides"}
    Private Shared ReadOnly CurrentUserKeys As String() = {FileExts & Ext, "Software\Classes\" & Ext,
        "Software\Classes\Quasavel.AssocFile" & Ext, "Software\Classes\Applications\qowview.exe",
        "Software\Classes\Applications\qowplay.exe", FileExts & ".qox", "Software\Classes\.qox",
        "Software\Classes\Quasavel.AssocFile.qox", "Software\Classes\Applications\qow.exe"}

    Public ReadOnly Folder As String

    ''' <summary>
    ''' Where the seeded executables live, e.g. "/tmp/qow1234/Program Files/qowview.exe".
    ''' </summary>
    Public Function Exe(ByVal Name As String) As String
        Return Path.Combine(Folder, Name)
    End Function

    Public Sub New()
        ' Windows always has PATHEXT; GetAppFromShell tries its suffixes for a missing executable.
        If Environment.GetEnvironmentVariable("PATHEXT") Is Nothing Then
            Environment.SetEnvironmentVariable("PATHEXT", ".COM;.EXE;.BAT;.CMD")
        End If
        Folder = Path.Combine(Path.GetTempPath, "qow" & Guid.NewGuid.ToString("N"), "Program Files")
        Directory.CreateDirectory(Folder)
        For Each Name As String In {"qowview.exe", "qowplay.exe", "qowother.exe", "qowhidden.exe", "qowenv.exe", "qowtwin1.exe", "qowtwin2.exe", "qowslides.dll"}
            File.WriteAllText(Exe(Name), "MZ")
        Next
        ' A program that records the arguments it was started with, for the open tests.
        File.WriteAllText(Exe("qowopen.sh"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > """ & Exe("opened.txt") & """" & vbLf)
        Process.Start("chmod", String.Format("+x ""{0}""", Exe("qowopen.sh"))).WaitForExit()
        ' rundll32 under %SystemRoot%: records its arguments, one a line.
        Environment.SetEnvironmentVariable("SystemRoot", Path.GetDirectoryName(Folder))
        Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(Folder), "system32"))
        File.WriteAllText(Path.Combine(Path.GetDirectoryName(Folder), "system32", "rundll32.exe"), "#!/bin/sh" & vbLf & "printf '%s\n' ""$@"" > """ & Exe("rundll.txt") & """" & vbLf)
        Process.Start("chmod", String.Format("+x ""{0}""", Path.Combine(Path.GetDirectoryName(Folder), "system32", "rundll32.exe"))).WaitForExit()
        Environment.SetEnvironmentVariable("QOWTESTDIR", Folder)
        ClearKeys()

        Using Hkcr As RegistryKey = Registry.ClassesRoot
            Using rkExt As RegistryKey = Hkcr.CreateSubKey(Ext)
                rkExt.SetValue(Nothing, "QowFile")
                rkExt.CreateSubKey("OpenWithProgids").SetValue("QowFile.Old", String.Empty)
                rkExt.CreateSubKey("OpenWithList\qowview.exe").Close()
            End Using
            Hkcr.CreateSubKey("QowFile").SetValue(Nothing, "Qow Document")
            ' Its icon file is missing.
            Hkcr.CreateSubKey("QowFile\DefaultIcon").SetValue(Nothing, Exe("gone.ico"))
            Verb(Hkcr, "QowFile", "open", String.Format("""{0}"" ""%1""", Exe("qowedit.exe")), "Qow Editor")
            File.WriteAllText(Exe("qowedit.exe"), "MZ")
            ' A version chain: the old progid names the current one, whose command has other
            ' arguments but the same friendly name.
            Hkcr.CreateSubKey("QowFile.Old\CurVer").SetValue(Nothing, "QowFile.2")
            Verb(Hkcr, "QowFile.2", "open", String.Format("""{0}"" /new ""%1""", Exe("qowedit.exe")), "Qow Editor")
            Verb(Hkcr, "QowGone", "open", String.Format("""{0}"" ""%1""", Exe("qowgone.exe")), Nothing)
            ' Unquoted, with a space in "Program Files" before the ".exe".
            Verb(Hkcr, "Applications\qowview.exe", "open", String.Format("{0} %1", Exe("qowview.exe")), Nothing)
            ' No "open" verb: "play" goes before "edit".
            Verb(Hkcr, "Applications\qowplay.exe", "edit", String.Format("""{0}"" /edit ""%1""", Exe("qowplay.exe")), Nothing)
            Verb(Hkcr, "Applications\qowplay.exe", "play", String.Format("""{0}"" ""%1""", Exe("qowplay.exe")), Nothing)
            Hkcr.CreateSubKey("Applications\qowplay.exe\SupportedTypes").SetValue(Ext, String.Empty)
            Verb(Hkcr, "Applications\qowother.exe", "open", String.Format("""{0}"" ""%1""", Exe("qowother.exe")), Nothing)
            Verb(Hkcr, "Applications\qowhidden.exe", "open", String.Format("""{0}"" ""%1""", Exe("qowhidden.exe")), Nothing)
            Hkcr.CreateSubKey("Applications\qowhidden.exe").SetValue("NoOpenWith", String.Empty)
            ' Supports the extension, but its executable is not on this machine.
            Verb(Hkcr, "Applications\qowgone.exe", "open", String.Format("""{0}"" ""%1""", Exe("qowgone.exe")), Nothing)
            Hkcr.CreateSubKey("Applications\qowgone.exe\SupportedTypes").SetValue(Ext, String.Empty)
            Verb(Hkcr, "Applications\qowopen.sh", "open", String.Format("""{0}"" ""%1""", Exe("qowopen.sh")), "Qow Opener")
            Hkcr.CreateSubKey("Applications\qowopen.sh").SetValue(Nothing, "Qow Text")
            ' Found only once the environment variable is expanded.
            Verb(Hkcr, "Applications\qowenv.exe", "open", """%QOWTESTDIR%\qowenv.exe"" ""%1""", Nothing)
            ' Two programs of one name.
            Verb(Hkcr, "Applications\qowtwin1.exe", "open", String.Format("""{0}"" ""%1""", Exe("qowtwin1.exe")), "Qow Twin")
            Verb(Hkcr, "Applications\qowtwin2.exe", "open", String.Format("""{0}"" ""%1""", Exe("qowtwin2.exe")), "Qow Twin")
            Verb(Hkcr, "Applications\qowslides", "open", String.Format("%SystemRoot%\System32\rundll32.exe ""{0}"",View %1", Exe("qowslides.dll")), "Qow Slides")
        End Using
        Registry.CurrentUser.CreateSubKey(FileExts & Ext).Close()
    End Sub

    Private Shared Sub Verb(ByVal Hkcr As RegistryKey, ByVal ProgId As String, ByVal Name As String, ByVal Command As String, ByVal FriendlyAppName As String)
        Using rkVerb As RegistryKey = Hkcr.CreateSubKey(String.Format("{0}\shell\{1}", ProgId, Name))
            rkVerb.CreateSubKey("command").SetValue(Nothing, Command)
            If FriendlyAppName IsNot Nothing Then
                rkVerb.SetValue("FriendlyAppName", FriendlyAppName)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The current user's FileExts key for ".qow", where UserChoice and the OpenWithList MRU live.
    ''' </summary>
    Public Shared Function UserFileExts() As RegistryKey
        Return Registry.CurrentUser.CreateSubKey(FileExts & Ext)
    End Function

    Private Shared Sub ClearKeys()
        For Each Key As String In ClassesRootKeys
            Registry.ClassesRoot.DeleteSubKeyTree(Key, False)
        Next
        For Each Key As String In CurrentUserKeys
            Registry.CurrentUser.DeleteSubKeyTree(Key, False)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ClearKeys()
        Environment.SetEnvironmentVariable("SystemRoot", Nothing)
        Environment.SetEnvironmentVariable("QOWTESTDIR", Nothing)
        Directory.Delete(Path.GetDirectoryName(Folder), True)
    End Sub
End Class

''' <summary>
''' The answers a ServiceDomain gives: drive letter, account, open-with lists, an app's open actions,
''' the traffic records, the spaces and the user's app categories.
''' </summary>
<Serializable>
Friend Class ServiceAnswers
    Public DriveLetter As Char = "Q"c
    Public Account As String = String.Empty
    Public OpenWithApps As Channel.OpenWithApp()()
    Public OpenActions As Channel.AppOpenActionsWithExtensions
    Public FlowDatas As Channel.AppFlowData() = {}
    Public Computers As String() = {}
    Public AppList As Channel.AppListCategory()
End Class

''' <summary>
''' Serves the Channel with fixed ServiceAnswers from a second AppDomain, which has remoting
''' channels of its own, at an endpoint of its own that QUASAVEL_CHANNEL points this process at.
''' A null OpenWithApps makes OnGetOpenWithAppList fail.
''' </summary>
Friend Class ServiceDomain
    Implements IDisposable

    Public Class Host
        Inherits MarshalByRefObject
        Private Service As Channel

        Public Sub Start(ByVal Answers As ServiceAnswers)
            Service = Channel.Host()
            AddHandler Service.GetVirtualDiskDriveLetter, Sub(sender, e) e.Result = Answers.DriveLetter
            AddHandler Service.GetVirtualDiskAccount, Sub(sender, e) e.Result = Answers.Account
            AddHandler Service.GetOpenWithAppList, Sub(sender, e)
                                                       If Answers.OpenWithApps Is Nothing Then Throw New IOException("No open-with list.")
                                                       e.Result = Answers.OpenWithApps
                                                   End Sub
            AddHandler Service.GetAppOpenActionsWithExtensions, Sub(sender, e) e.Result = Answers.OpenActions
            AddHandler Service.GetAppFlowDatas, Sub(sender, e) e.Result = Answers.FlowDatas
            AddHandler Service.GetComputers, Sub(sender, e) e.Result = Answers.Computers
            AddHandler Service.GetAppList, Sub(sender, e) e.Result = Answers.AppList
        End Sub

        ''' <summary>
        ''' Stops serving, so that a proxy still held elsewhere fails instead of reaching it.
        ''' </summary>
        Public Sub [Stop]()
            Runtime.Remoting.RemotingServices.Disconnect(Service)
            For Each Registered In Runtime.Remoting.Channels.ChannelServices.RegisteredChannels
                Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(Registered)
            Next
        End Sub
    End Class

    Private ReadOnly _Domain As AppDomain
    Private ReadOnly _Host As Host
    Private ReadOnly _PortName As String = "QuasavelTests" & Guid.NewGuid.ToString("N")

    Public Sub New(ByVal Answers As ServiceAnswers)
        Environment.SetEnvironmentVariable("QUASAVEL_CHANNEL", String.Format("ipc://{0}/Channel", _PortName))
        _Domain = AppDomain.CreateDomain(_PortName, Nothing, AppDomain.CurrentDomain.SetupInformation)
        _Host = CType(_Domain.CreateInstanceAndUnwrap(GetType(Host).Assembly.FullName, GetType(Host).FullName), Host)
        _Host.Start(Answers)
    End Sub

    ''' <summary>
    ''' Shows the form and runs the messages until Done is true (at most 20 seconds).
    ''' </summary>
    Public Shared Sub ShowUntil(ByVal Form As Form, ByVal Done As Func(Of Boolean))
        Form.Show()
        RunUntil(Done)
    End Sub

    Public Shared Sub RunUntil(ByVal Done As Func(Of Boolean))
        Dim Waited As Stopwatch = Stopwatch.StartNew
        Do Until Done() OrElse Waited.Elapsed.TotalSeconds > 20
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Assert.True(Done())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Host.Stop()
        AppDomain.Unload(_Domain)
        ' Under Mono the port is a socket file in the temp folder.
        File.Delete(Path.Combine(Path.GetTempPath, _PortName))
    End Sub
End Class

Public Class OpenWithTests

    <Theory>
    <InlineData("""C:\Program Files\Qow\qow.exe"" ""%1""", "C:\Program Files\Qow\qow.exe", """%1""", False, False)>
    <InlineData("C:\Program Files\Qow\qow.exe /open %1", "C:\Program Files\Qow\qow.exe", "/open %1", False, False)>
    <InlineData("%SystemRoot%\System32\rundll32.exe shimgvw.dll,ImageView_Fullscreen %1", "shimgvw.dll", "ImageView_Fullscreen %1", True, False)>
    <InlineData("C:\Windows\SysWow64\rundll32.exe ""%ProgramFiles%\Qow\view.dll"",View %1", "%ProgramFiles%\Qow\view.dll", "View %1", True, True)>
    Public Sub CommandSplitsRegistryCommandLines(ByVal CmdLine As String, ByVal ExecutablePath As String, ByVal Arguments As String,
                                                 ByVal UseRunDll As Boolean, ByVal WOW64 As Boolean)
        Dim Command As New OpenWithList.Command(CmdLine)

        Assert.Equal(ExecutablePath, Command.ExecutablePath)
        Assert.Equal(Arguments, Command.Command)
        Assert.Equal(UseRunDll, Command.UseRunDll)
        Assert.Equal(WOW64, Command.WOW64)
    End Sub

    <Fact>
    Public Sub ListsRecommendedAndOtherProgramsFromTheRegistry()
        Using Seed As New OpenWithRegistry
            Dim List As OpenWithList = OpenWithList.GetOpenWithList(OpenWithRegistry.Ext)

            ' The class progid and the CurVer target share a friendly name and merge into one entry;
            ' the executable that does not exist is left out.
            Assert.Equal({"Qow Editor", "qowplay.exe", "qowview.exe"}, List.AppForExt.Select(Function(App) App.FriendlyAppName))
            Dim Editor As OpenWithList.App = List.AppForExt(0)
            Assert.Equal({"QowFile", "QowFile.2"}, Editor.ProgIds.Keys.OrderBy(Function(Key) Key))
            Assert.Equal(Seed.Exe("qowedit.exe"), Editor.Command.ExecutablePath)
            Assert.Equal("""%1""", Editor.Command.Command)
            Assert.Equal(Seed.Exe("qowview.exe"), List.AppForExt(2).Command.ExecutablePath)
            Assert.Equal("play", List.AppForExt(1).ProgIds.Values.Single.Action)
            ' Other programs: every Applications entry not recommended, without NoOpenWith ones.
            Dim Others As String() = List.OtherApps.Select(Function(App) App.FriendlyAppName).ToArray
            Assert.Contains("qowother.exe", Others)
            Assert.DoesNotContain("qowhidden.exe", Others)
            Assert.DoesNotContain("qowview.exe", Others)
            ' An executable path with an environment variable; two programs of one name listed once.
            Assert.Contains("qowenv.exe", Others)
            Assert.Single(Others, "Qow Twin")

            ' With unknown apps, the missing executable is listed without a command.
            Dim WithUnknown As OpenWithList = OpenWithList.GetOpenWithList(OpenWithRegistry.Ext, True)
            Dim Unknown As OpenWithList.App = WithUnknown.AppForExt.Single(Function(App) App.Command Is Nothing)
            Assert.True(Unknown.ProgIds.ContainsKey("Applications\qowgone.exe"))
            Assert.DoesNotContain(WithUnknown.OtherApps, Function(App) App.Command Is Nothing)
        End Using
    End Sub

    <Fact>
    Public Sub DefaultAppPrefersUserChoiceOverTheClassProgId()
        Using Seed As New OpenWithRegistry
            Assert.Equal("Qow Editor", OpenWithList.GetOpenWithList(OpenWithRegistry.Ext).DefaultApp.FriendlyAppName)

            Using FileExts As RegistryKey = OpenWithRegistry.UserFileExts
                FileExts.CreateSubKey("UserChoice").SetValue("Progid", "Applications\qowview.exe")
            End Using
            Dim List As OpenWithList = OpenWithList.GetOpenWithList(OpenWithRegistry.Ext)
            Assert.Equal("qowview.exe", List.DefaultApp.FriendlyAppName)
            Assert.Equal("Applications\qowview.exe", List.DefaultProgid.Name)
            Assert.False(List.IsUnknownApp)
        End Using
    End Sub

    <Fact>
    Public Sub IsUnknownAppWhenTheDefaultProgIdHasNoExecutable()
        Using Seed As New OpenWithRegistry
            Registry.ClassesRoot.CreateSubKey(OpenWithRegistry.Ext).SetValue(Nothing, "QowGone")

            ' Listed without unknown apps, nothing matches but the progid is registered.
            Dim List As OpenWithList = OpenWithList.GetOpenWithList(OpenWithRegistry.Ext)
            Assert.Null(List.DefaultApp)
            Assert.True(List.IsUnknownApp)
            ' Listed with them, the default app is the one without a command.
            Assert.True(OpenWithList.GetOpenWithList(OpenWithRegistry.Ext, True).IsUnknownApp)

            Registry.ClassesRoot.CreateSubKey(OpenWithRegistry.Ext).SetValue(Nothing, "QowNotRegistered")
            Assert.False(OpenWithList.GetOpenWithList(OpenWithRegistry.Ext).IsUnknownApp)
        End Using
    End Sub

    Private Shared Function UserValue(ByVal Key As String, ByVal Name As String) As Object
        Using rk As RegistryKey = Registry.CurrentUser.OpenSubKey(Key)
            Return If(rk Is Nothing, Nothing, rk.GetValue(Name))
        End Using
    End Function

    <Fact>
    Public Sub SetDefaultRegistersItsOwnProgIdAndKeepsTheMruLetters()
        Using Seed As New OpenWithRegistry
            Using OpenWithList As RegistryKey = OpenWithRegistry.UserFileExts.CreateSubKey("OpenWithList")
                OpenWithList.SetValue("a", "qowview.exe")
                OpenWithList.SetValue("b", "x.exe")
                OpenWithList.SetValue("MRUList", "ba")
            End Using
            ' A browsed program: no progid, so it is registered under Applications first.
            Dim Viewer As New OpenWithList.App(New OpenWithList.App.ProgId(String.Empty, String.Empty, String.Empty), "Viewer", String.Empty,
                                               New OpenWithList.Command(Seed.Exe("qowview.exe"), """%1"""), Nothing, False)
            Viewer.SetDefault(OpenWithRegistry.Ext)

            Dim ViewerCommand As String = String.Format("""{0}"" ""%1""", Seed.Exe("qowview.exe"))
            Assert.Equal(ViewerCommand, UserValue("Software\Classes\Applications\qowview.exe\shell\open\command", Nothing))
            Assert.Equal("Quasavel.AssocFile.qow", UserValue("Software\Classes\.qow", Nothing))
            Assert.Equal(ViewerCommand, UserValue("Software\Classes\Quasavel.AssocFile.qow\shell\open\command", Nothing))
            Dim FileExts As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\.qow"
            Assert.Equal("ab", UserValue(FileExts & "\OpenWithList", "MRUList"))
            Assert.Null(Registry.CurrentUser.OpenSubKey(FileExts & "\UserChoice"))

            ' A second program takes over the own progid again and gets the first free letter.
            Dim Player As New OpenWithList.App(New OpenWithList.App.ProgId("Applications\qowplay.exe", "open", "Qow Media"), "Player", String.Empty,
                                               New OpenWithList.Command(Seed.Exe("qowplay.exe"), "/play %1"), Nothing, False)
            Player.SetDefault(OpenWithRegistry.Ext)

            Assert.Equal(String.Format("""{0}"" /play %1", Seed.Exe("qowplay.exe")), UserValue("Software\Classes\Quasavel.AssocFile.qow\shell\open\command", Nothing))
            Assert.Equal("Qow Media", UserValue("Software\Classes\Quasavel.AssocFile.qow", Nothing))
            Assert.Equal("qowplay.exe", UserValue(FileExts & "\OpenWithList", "c"))
            Assert.Equal("cab", UserValue(FileExts & "\OpenWithList", "MRUList"))
        End Using
    End Sub

    <Fact>
    Public Sub SetDefaultWritesUserChoiceWhenAnotherProgIdHoldsTheClass()
        Using Seed As New OpenWithRegistry
            Registry.CurrentUser.CreateSubKey("Software\Classes\.qow").SetValue(Nothing, "Other.Document")
            Dim Editor As OpenWithList.App = OpenWithList.GetOpenWithList(OpenWithRegistry.Ext).AppForExt.First(Function(App) App.FriendlyAppName = "Qow Editor")

            ' Mono has no registry access rules: the deny rule that follows the ProgId write throws
            ' PlatformNotSupportedException here.
            Record.Exception(Sub() Editor.SetDefault(OpenWithRegistry.Ext))

            Dim FileExts As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\.qow"
            Assert.Equal("Other.Document", UserValue("Software\Classes\.qow", Nothing))
            Assert.Null(Registry.CurrentUser.OpenSubKey("Software\Classes\Quasavel.AssocFile.qow"))
            Assert.Equal(Editor.ProgIds.Keys.First, UserValue(FileExts & "\UserChoice", "ProgId"))
        End Using
    End Sub

    ''' <summary>
    ''' A Quasavel app for the extension, as the service lists it, with a PNG icon.
    ''' </summary>
    Private Shared Function QuasavelApp() As Channel.OpenWithApp
        Using Icon As New Bitmap(16, 16), Stream As New MemoryStream
            Icon.Save(Stream, Imaging.ImageFormat.Png)
            Return New Channel.OpenWithApp With {.AppName = "QowSuite", .Description = "Qow Suite", .CompanyName = "Qow Works",
                .FileDescription = "Qow Document", .ExecutablePath = "\qow.exe", .Command = """%1""", .Icon = Stream.ToArray}
        End Using
    End Function

    Private Shared Function ListedApps(ByVal Form As FrmOpenWith) As ListView
        Return CType(Form.Controls.Find("AppListView", True).Single, ListView)
    End Function

    <Fact>
    Public Sub FrmOpenWithOpensTheFileWithTheChosenProgramAndCanKeepIt()
        Dim Answers As New ServiceAnswers With {.Account = "qow" & Guid.NewGuid.ToString("N"), .OpenWithApps = {New Channel.OpenWithApp() {QuasavelApp()}, New Channel.OpenWithApp() {}}}
        Using Seed As New OpenWithRegistry, Service As New ServiceDomain(Answers)
            ' The "%20" in the name must reach the program unchanged.
            Dim FilePath As String = Seed.Exe("My Notes%20.qow")
            Using Form As New FrmOpenWith(FilePath)
                ServiceDomain.ShowUntil(Form, Function() ListedApps(Form).Items.Count > 0)
                Dim Items As ListViewItem() = ListedApps(Form).Items.Cast(Of ListViewItem).ToArray
                Assert.Equal({"Qow Suite", "Qow Editor", "qowplay.exe", "qowview.exe"}, Items.Where(Function(Item) Item.Group Is ListedApps(Form).Groups(0)).Select(Function(Item) Item.Text))
                Assert.Equal("Q:\$Apps\QowSuite\qow.exe", CType(Items(0).Tag, OpenWithList.App).Command.ExecutablePath)
                Assert.Contains(Items, Function(Item) Item.Text = "qowenv.exe")

                Items.Single(Function(Item) Item.Text = "Qow Opener").Selected = True
                CType(Form.Controls.Find("AlwaysUseCheckBox", True).Single, CheckBox).Checked = True
                Form.AcceptButton.PerformClick()

                Assert.Equal(DialogResult.OK, Form.DialogResult)
                ServiceDomain.RunUntil(Function() File.Exists(Seed.Exe("opened.txt")))
                Assert.Equal(FilePath, File.ReadAllText(Seed.Exe("opened.txt")))
                Assert.Equal("Quasavel.AssocFile.qow", Registry.CurrentUser.OpenSubKey("Software\Classes\.qow").GetValue(Nothing))
            End Using
            ' A program run through rundll32, which lives under %SystemRoot%.
            Using Form As New FrmOpenWith(FilePath)
                ServiceDomain.ShowUntil(Form, Function() ListedApps(Form).Items.Count > 0)
                ListedApps(Form).Items.Cast(Of ListViewItem).Single(Function(Item) Item.Text = "Qow Slides").Selected = True
                Form.AcceptButton.PerformClick()
                ServiceDomain.RunUntil(Function() File.Exists(Seed.Exe("rundll.txt")))
                Assert.Equal({Seed.Exe("qowslides.dll") & ",View", FilePath}, File.ReadAllLines(Seed.Exe("rundll.txt")))
            End Using
        End Using
        Directory.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Quasavel", "Quasavel Live", "OpenWith", Answers.Account), True)
    End Sub

    <Fact>
    Public Sub FrmOpenWithListsTheCachedQuasavelAppsWhenTheServiceCallFails()
        Dim Answers As New ServiceAnswers With {.Account = "qow" & Guid.NewGuid.ToString("N"), .OpenWithApps = {New Channel.OpenWithApp() {QuasavelApp()}, New Channel.OpenWithApp() {}}}
        Dim CacheFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Quasavel", "Quasavel Live", "OpenWith", Answers.Account)
        Using Seed As New OpenWithRegistry
            Using Service As New ServiceDomain(Answers), Form As New FrmOpenWith(Seed.Exe("a.qow"))
                ServiceDomain.ShowUntil(Form, Function() ListedApps(Form).Items.Count > 0)
            End Using
            Assert.True(File.Exists(Path.Combine(CacheFolder, "qow")))

            Answers.OpenWithApps = Nothing
            Using Service As New ServiceDomain(Answers), Form As New FrmOpenWith(Seed.Exe("b.qow"))
                ServiceDomain.ShowUntil(Form, Function() ListedApps(Form).Items.Count > 0)
                Assert.Equal("Qow Suite", ListedApps(Form).Items(0).Text)
            End Using
        End Using
        Directory.Delete(CacheFolder, True)
    End Sub
End Class
