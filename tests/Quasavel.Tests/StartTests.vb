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
    Private Const Patience As Integer = 30000

    ''' <summary>
    ''' The stand-in; New points this process's Channel at its endpoint, Start starts it.
    ''' </summary>
    Private Class StandIn
        Implements IDisposable
        Public ReadOnly Root As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
        Private ReadOnly _PortName As String = "QuasavelStart" & Guid.NewGuid.ToString("N")
        Private ReadOnly _Rate As Integer
        Private _Process As Process

        Public Sub New(Optional ByVal Start As Boolean = True, Optional ByVal Rate As Integer = 1000000)
            Environment.SetEnvironmentVariable("QUASAVEL_CHANNEL", String.Format("ipc://{0}/Channel", _PortName))
            _Rate = Rate
            If Start Then Me.Start()
        End Sub

        Public Sub Start()
            _Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" {2}", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuasavelService.exe"), Root, _Rate)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            _Process.BeginOutputReadLine()
            Dim Waited As Stopwatch = Stopwatch.StartNew
            While Channel.GetChannel() Is Nothing
                If Waited.ElapsedMilliseconds > Patience Then Throw New TimeoutException("The service stand-in did not answer.")
                Thread.Sleep(100)
            End While
        End Sub

        Public Sub SignIn()
            Dim Cn As Channel = Channel.GetChannel()
            Cn.OnUILogin(Process.GetCurrentProcess.Id, System.Text.Encoding.UTF8.GetBytes("demo:demo-password"))
            Cn.OnVirtualDiskLogin(Process.GetCurrentProcess.Id, False, Channel.AppListType.ServerList)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _Process IsNot Nothing Then
                _Process.Kill()
                _Process.WaitForExit()
            End If
            If Directory.Exists(Root) Then Directory.Delete(Root, True)
            File.Delete(Path.Combine(Path.GetTempPath, _PortName))
        End Sub
    End Class

    ''' <summary>
    ''' Runs the actions given for a form's type once for each form that shows on top (so not while
    ''' a dialog its Load opened is still up), posted to the form so a dialog it opens does not block
    ''' the timer.
    ''' </summary>
    Private Class Driver
        Implements IDisposable
        Private ReadOnly _Timer As New System.Windows.Forms.Timer With {.Interval = 100}
        Private ReadOnly _Seen As New HashSet(Of Form)
        Private ReadOnly _Actions As New List(Of Action(Of Form))

        Public Sub New()
            AddHandler _Timer.Tick, Sub()
                                        Dim Frm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(Open) Open.Visible)
                                        If Frm Is Nothing OrElse Not _Seen.Add(Frm) Then Return
                                        For Each Act As Action(Of Form) In _Actions
                                            Frm.BeginInvoke(Act, Frm)
                                        Next
                                    End Sub
            _Timer.Start()
        End Sub

        Public Function [When](Of T As Form)(ByVal Act As Action(Of T)) As Driver
            _Actions.Add(Sub(Frm) If TypeOf Frm Is T Then Act(CType(Frm, T)))
            Return Me
        End Function

        ''' <summary>
        ''' Answers every message box with Result.
        ''' </summary>
        Public Function Answer(ByVal Result As DialogResult) As Driver
            _Actions.Add(Sub(Frm) If Frm.GetType.Name = "MessageBoxForm" Then Frm.DialogResult = Result)
            Return Me
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _Timer.Dispose()
        End Sub
    End Class

    Private Shared Function Find(Of T As Control)(ByVal Frm As Form, ByVal Name As String) As T
        Return CType(Frm.Controls.Find(Name, True).Single, T)
    End Function

    Private Shared Sub Click(ByVal Frm As Form, ByVal Name As String)
        Find(Of Button)(Frm, Name).PerformClick()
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

    Private Shared Sub PumpUntil(ByVal Done As Func(Of Boolean))
        Dim Waited As Stopwatch = Stopwatch.StartNew
        Do Until Done()
            If Waited.ElapsedMilliseconds > Patience Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub StartWaitsForTheServiceThenShowsItsComponentUpdate()
        Dim Installed As ProgressBar() = Nothing
        Using Service As New StandIn(False, 8000), Drive As New Driver
            Drive.When(Of FrmWaitingConnection)(Sub(Frm) Service.Start()) _
                 .When(Of FrmInstallComponents)(Sub(Frm) AddHandler Frm.FormClosed, Sub() Installed = {Find(Of ProgressBar)(Frm, "DownloadProgressBar"), Find(Of ProgressBar)(Frm, "InstallProgressBar")})
            Dim App As New MyApplication

            App.Connect()
            App.InstallComponents()

            Assert.NotNull(Installed)
            Assert.Equal(Directory.GetFiles(Path.Combine(Service.Root, "Components")).Sum(Function(F) New FileInfo(F).Length), Installed(0).Maximum)
            Assert.Equal(Installed(0).Maximum, Installed(0).Value)
            Assert.Equal({3, 3}, {Installed(1).Value, Installed(1).Maximum})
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
        Using Service As New StandIn, Drive As New Driver
            Dim Opened As String = Path.Combine(Service.Root, "help-opened")
            Dim Browser As String = Path.Combine(Service.Root, "browser.sh")
            File.WriteAllText(Browser, "#!/bin/sh" & vbLf & "touch '" & Opened & "'" & vbLf)
            Process.Start("chmod", "+x " & Browser).WaitForExit()
            MySettings.Default("ShareHelpUrl") = Browser
            Drive.When(Of FrmSelectInitType)(Sub(Frm)
                                                 Find(Of RadioButton)(Frm, Choice).Checked = True
                                                 Click(Frm, "OK_Button")
                                             End Sub) _
                 .When(Of FrmSelectAppShortCutType)(Sub(Frm) Click(Frm, "OK_Button")) _
                 .When(Of FrmInitSelectSpace)(Sub(Frm) Click(Frm, "OK_Button")) _
                 .When(Of FrmWebLogin)(AddressOf SignIn) _
                 .Answer(DialogResult.Yes)
            Dim App As New MyApplication
            App.Connect()

            App.FirstRunInit()

            Assert.Equal(Initialized, Channel.GetChannel().OnIsInitialized(String.Empty))
            Thread.Sleep(500)
            Assert.Equal(HelpOpened, File.Exists(Opened))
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
                    Tuple.Create({"SetAssociations", "TextPad"}, GetType(FrmSetAssociations)),
                    Tuple.Create({"AppFlowData"}, GetType(FrmAppFlowData))}
                Using MainForm As Form = MyApplication.CreateMainForm(Start.Item1)
                    Assert.IsType(Start.Item2, MainForm)
                    MainForm.Show()
                    Application.DoEvents()
                    Assert.True(MainForm.Visible)
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ACacheDownloadIsAddedUpdatedAndRemoved()
        Using Service As New StandIn(Rate:=3000), Drive As New Driver
            Dim Cache As FrmVirtualDiskDownloadCache = Nothing
            Drive.When(Of FrmVirtualDiskDownloadCache)(Sub(Frm) Cache = Frm)
            Channel.GetChannel().OnCancelUpdate()
            PumpUntil(Function() Channel.GetChannel().OnGetComponentsUpdateStatus().Completed)
            Service.SignIn()
            Dim App As New MyApplication
            Dim Positions As New HashSet(Of String)

            GetType(WindowsFormsApplicationBase).GetMethod("OnStartup", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(App, {New StartupEventArgs(New ObjectModel.ReadOnlyCollection(Of String)({}))})
            PumpUntil(Function()
                          If Cache IsNot Nothing Then
                              Dim Row As ListViewItem = Find(Of ListView)(Cache, "AppsListView").Items("1")
                              If Row IsNot Nothing Then Positions.Add(Row.SubItems(1).Text)
                          End If
                          ' Hidden between two downloads too, so it waits for the seed's three apps.
                          Return Cache IsNot Nothing AndAlso Not Cache.Visible AndAlso Channel.GetChannel().OnGetVirtualDiskDownloads().Count(Function(Download) Download.Position = Download.Length) = 3
                      End Function)
            App.DownloadTimer.Stop()

            Assert.True(Positions.Count >= 2, "The row's position was not updated.")
            Assert.Empty(Find(Of ListView)(Cache, "AppsListView").Items)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnhandledExceptionIsSentToTheCollectionService()
        Dim Reports As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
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
