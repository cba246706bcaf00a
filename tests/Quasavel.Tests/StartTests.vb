Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Threading
Imports Microsoft.VisualBasic.ApplicationServices
Imports Xunit
Imports Quasavel
Imports Quasavel.IPCCore
Imports LordaRel
Imports LordaRel.My

''' <summary>
''' LordaRel's start (My.Application) against the service stand-in (stubs/QuasavelService), which
''' each test starts as its own process at an endpoint of its own. The windows the start opens are
''' answered from a timer on the test's thread, as a user would.
''' </summary>
Public Class StartTests
    Private Shared Sub Click(ByVal Frm As Form, ByVal Name As String)
        Frm.Find(Of Button)(Name).PerformClick()
    End Sub

    ''' <summary>
    ''' Does the sign-in page's part: encrypts the account's data with the public key the form put in
    ''' its address and hands it to SetAuthorize, as the page script does.
    ''' </summary>
    Private Shared Sub SignIn(ByVal Login As FrmWebLogin)
        Dim LoginUrl As String = GetType(FrmWebLogin).GetField("LoginUrl", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Login)
        Using RSA As New RSACryptoServiceProvider
            RSA.ImportParameters(SerializationHelper.Deserialize(Convert.HexStringToByteArray(LoginUrl.Substring(LoginUrl.LastIndexOf("%3d") + 3))))
            Login.SetAuthorize(Convert.ByteArrayToHexString(RSA.Encrypt(System.Text.Encoding.UTF8.GetBytes("demo:demo-password"), True)))
        End Using
    End Sub

    <Fact>
    Public Sub StartWaitsForTheServiceThenShowsItsComponentUpdate()
        Dim Installed As ProgressBar() = Nothing
        Using Service As New StandIn(False, 8000), Answer As New ModalAnswer(Function(Frm)
                                                                                  If TypeOf Frm Is FrmWaitingConnection Then Service.Start()
                                                                                  If TypeOf Frm Is FrmInstallComponents Then AddHandler Frm.FormClosed, Sub() Installed = {Frm.Find(Of ProgressBar)("DownloadProgressBar"), Frm.Find(Of ProgressBar)("InstallProgressBar")}
                                                                                  Return True
                                                                              End Function)
            Dim App As New MyApplication

            App.Connect()
            App.InstallComponents()

            Assert.NotNull(Installed)
            Assert.Equal(Directory.GetFiles(Path.Combine(Service.Root, "Components")).Sum(Function(F) New FileInfo(F).Length), Installed(0).Maximum)
            Assert.Equal(Installed(0).Maximum, Installed(0).Value)
            Assert.Equal({3, 3}, {Installed(1).Value, Installed(1).Maximum})
        End Using

        ' A download a bit over a gigabyte: its overall bar, download and components, still fits.
        Using Big As New FrmInstallComponents(1100000000L, 3)
            Big.DownloadingSize = 1100000000L
            Big.InstalledComponentCount = 3
            Dim All As ProgressBar = Big.Find(Of ProgressBar)("AllProgressBar")
            Assert.Equal(All.Maximum, All.Value)
        End Using
    End Sub

    ''' <summary>
    ''' NoInit leaves the service uninitialized; Init signs the virtual disk in through the options
    ''' dialog and opens the sharing help; Move moves the machine through FrmInitSelectSpace. Both
    ''' fall back to the web sign-in.
    ''' </summary>
    <Theory>
    <InlineData("NoInitRadioButton", False, False)>
    <InlineData("InitRadioButton", True, True)>
    <InlineData("MoveRadioButton", True, False)>
    Public Sub FirstRunInitOfEachType(ByVal Choice As String, ByVal Initialized As Boolean, ByVal HelpOpened As Boolean)
        Using Service As New StandIn, Answer As New ModalAnswer(Function(Frm)
                                                                    If TypeOf Frm Is FrmSelectInitType Then Frm.Find(Of RadioButton)(Choice).Checked = True
                                                                    If TypeOf Frm Is FrmSelectInitType OrElse TypeOf Frm Is FrmSelectAppShortCutType OrElse TypeOf Frm Is FrmInitSelectSpace Then Click(Frm, "OK_Button")
                                                                    If TypeOf Frm Is FrmWebLogin Then SignIn(Frm)
                                                                    ModalAnswer.MessageBox(Frm, DialogResult.Yes)
                                                                    Return True
                                                                End Function)
            Dim Opened As String = Path.Combine(Service.Root, "help-opened")
            Dim Browser As String = Path.Combine(Service.Root, "browser.sh")
            File.WriteAllText(Browser, "#!/bin/sh" & vbLf & "touch '" & Opened & "'" & vbLf)
            Process.Start("chmod", "+x " & Browser).WaitForExit()
            MySettings.Default("ShareHelpUrl") = Browser
            Dim App As New MyApplication
            App.Connect()

            App.FirstRunInit()

            Assert.Equal(Initialized, Channel.GetChannel().OnIsInitialized(String.Empty))
            Thread.Sleep(500)
            Assert.Equal(HelpOpened, File.Exists(Opened))
        End Using
    End Sub

    <Fact>
    Public Sub MoveWithNoSpacesListsNone()
        Using Service As New ServiceDomain(New ServiceAnswers With {.Computers = {}}), SelectSpace As New FrmInitSelectSpace
            SelectSpace.Show()
            Application.DoEvents()
            Assert.True(SelectSpace.Visible)
            Assert.Empty(SelectSpace.Find(Of ListBox)("SpaceListBox").Items)
        End Using
    End Sub

    ''' <summary>
    ''' The options dialog signs in; when the service refuses and the user closes the sign-in page,
    ''' it stays open without a result.
    ''' </summary>
    <Fact>
    Public Sub OptionsStayOpenWhenTheSignInIsCancelled()
        Using Service As New StandIn, Options As New FrmSelectAppShortCutType, Answer As New ModalAnswer(Function(Frm)
                                                                                                         If TypeOf Frm Is FrmWebLogin Then Frm.Close()
                                                                                                         Return ModalAnswer.MessageBox(Frm, DialogResult.No) OrElse TypeOf Frm Is FrmWebLogin
                                                                                                     End Function)
            Options.Show()
            Click(Options, "OK_Button")

            Assert.True(Options.Visible)
            Assert.Equal(DialogResult.None, Options.DialogResult)
            Assert.False(Channel.GetChannel().OnIsInitialized(String.Empty))
        End Using
    End Sub

    <Fact>
    Public Sub EachArgumentOpensItsWindow()
        Using Service As New StandIn
            Service.SignIn()
            Dim Document As String = Path.Combine(Service.Root, "notes.txt")
            File.WriteAllText(Document, "notes")
            For Each Start As Tuple(Of String(), Type) In {
                    Tuple.Create(New String() {}, GetType(FrmAppList)),
                    Tuple.Create({"Setting"}, GetType(FrmSelectAppShortCutType)),
                    Tuple.Create({"OpenWith", Document}, GetType(FrmOpenWith)),
                    Tuple.Create({"AppFlowData"}, GetType(FrmAppFlowData))}
                Using MainForm As Form = MyApplication.CreateMainForm(Start.Item1)
                    Assert.IsType(Start.Item2, MainForm)
                    MainForm.Show()
                    Application.DoEvents()
                    Assert.True(MainForm.Visible)
                    ' Open With and the app list load on threads of their own, which need the window still there.
                    If TypeOf MainForm Is FrmOpenWith Then WaitFor(Function() Not MainForm.Find(Of ProgressBar)("ProgressBar").Visible)
                    If TypeOf MainForm Is FrmAppList Then WaitFor(Function() Field(Of Object)(MainForm, "_ClassificationList") IsNot Nothing)
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ACacheDownloadIsAddedUpdatedAndRemoved()
        Dim Cache As FrmVirtualDiskDownloadCache = Nothing
        Using Service As New StandIn(Rate:=3000), Answer As New ModalAnswer(Function(Frm)
                                                                                 If TypeOf Frm Is FrmVirtualDiskDownloadCache Then Cache = Frm
                                                                                 Return True
                                                                             End Function)
            Channel.GetChannel().OnCancelUpdate()
            WaitFor(Function() Channel.GetChannel().OnGetComponentsUpdateStatus().Completed)
            Service.SignIn()
            Dim App As New MyApplication
            Dim Positions As New HashSet(Of String)

            GetType(WindowsFormsApplicationBase).GetMethod("OnStartup", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(App, {New StartupEventArgs(New ObjectModel.ReadOnlyCollection(Of String)({}))})
            WaitFor(Function()
                          If Cache IsNot Nothing Then
                              Dim Row As ListViewItem = Cache.Find(Of ListView)("AppsListView").Items("1")
                              If Row IsNot Nothing Then Positions.Add(Row.SubItems(1).Text)
                          End If
                          ' Hidden between two downloads too, so it waits for the seed's three apps.
                          Return Cache IsNot Nothing AndAlso Not Cache.Visible AndAlso Channel.GetChannel().OnGetVirtualDiskDownloads().Count(Function(Download) Download.Position = Download.Length) = 3
                      End Function)
            App.DownloadTimer.Stop()

            Assert.True(Positions.Count >= 2, "The row's position was not updated.")
            Assert.Empty(Cache.Find(Of ListView)("AppsListView").Items)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnhandledExceptionIsSentToTheCollectionService()
        Dim Reports As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
        ' Mono's configuration may hold an empty client section read while another test ran.
        Configuration.ConfigurationManager.RefreshSection("system.serviceModel/client")
        Dim Address As Uri = New LordaRel.Web.CollectionExceptionSoapClient().Endpoint.Address.Uri
        Using Service As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1}/ ""{2}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ExceptionService.exe"), Address, Reports)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Try
                Service.StandardOutput.ReadLine()
                Dim Thrown As New InvalidOperationException("The start failed.")

                GetType(WindowsFormsApplicationBase).GetMethod("OnUnhandledException", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New MyApplication, {New UnhandledExceptionEventArgs(True, Thrown)})

                Dim Report As String = Directory.GetDirectories(Reports).Single
                Assert.Equal(Thrown.Message, File.ReadAllText(Path.Combine(Report, "Message.txt")))
                Assert.Equal(Thrown.ToString, File.ReadAllText(Path.Combine(Report, "Exception.txt")))
                Assert.Equal(Thrown.Message, CType(SerializationHelper.Deserialize(File.ReadAllBytes(Path.Combine(Report, "Exception.bin"))), InvalidOperationException).Message)
            Finally
                Service.Kill()
                Directory.Delete(Reports, True)
            End Try
        End Using
    End Sub
End Class
