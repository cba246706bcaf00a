Imports System.IO
Imports System.Threading
Imports Quasavel.IPCCore

''' <summary>
''' A running stand-in; it also points this process's Channel at it. With Start False it starts only
''' when Start is called; Rate paces its component and cache copies (bytes per second).
''' </summary>
Friend Class StandIn
    Implements IDisposable
    ''' <summary>
    ''' The folder of the tests and of the programs built beside them.
    ''' </summary>
    Public Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(StandIn).Assembly.Location)
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
    Private _Process As Process
    Private ReadOnly _PortName As String = String.Format("QuasavelTests{0}", Guid.NewGuid.ToString("N"))
    Private ReadOnly _Rate As Integer

    Public Sub New(Optional ByVal Start As Boolean = True, Optional ByVal Rate As Integer = 1000000)
        Environment.SetEnvironmentVariable("QUASAVEL_CHANNEL", String.Format("ipc://{0}/Channel", _PortName))
        _Rate = Rate
        If Start Then Me.Start()
    End Sub

    Public Sub Start()
        Dim Info As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" {2}", Path.Combine(Folder, "QuasavelService.exe"), Root, _Rate)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Info.EnvironmentVariables("QUASAVEL_CHANNEL") = Environment.GetEnvironmentVariable("QUASAVEL_CHANNEL")
        _Process = Process.Start(Info)
        ' Read, so a stand-in printing one line per call never fills the pipe and blocks.
        _Process.BeginOutputReadLine()
        Dim Waited As Stopwatch = Stopwatch.StartNew
        While Channel.GetChannel() Is Nothing
            If Waited.Elapsed.TotalSeconds > 30 Then Throw New TimeoutException("The service stand-in did not answer.")
            Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>
    ''' Signs the virtual disk in as the seeded account, as the sign-in page and the options dialog do.
    ''' </summary>
    Public Sub SignIn()
        Dim Service As Channel = Channel.GetChannel()
        Service.OnUILogin(Process.GetCurrentProcess.Id, System.Text.Encoding.UTF8.GetBytes("demo:demo-password"))
        Service.OnVirtualDiskLogin(Process.GetCurrentProcess.Id, False, Channel.AppListType.ServerList)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _Process Is Nothing Then Return
        _Process.Kill()
        _Process.WaitForExit()
        Directory.Delete(Root, True)
        ' Under Mono the port is a socket file in the temp folder.
        File.Delete(Path.Combine(Path.GetTempPath, _PortName))
    End Sub
End Class

''' <summary>
''' Answers the modal windows that a call opens: while it lives, each tick hands the newest open
''' form not answered yet to Answer, which returns True once it has acted on it.
''' </summary>
Friend Class ModalAnswer
    Implements IDisposable
    Private WithEvents _Timer As New Windows.Forms.Timer With {.Interval = 300}
    Private ReadOnly _Answer As Func(Of Form, Boolean)
    Private ReadOnly _Seen As New HashSet(Of Form)

    Public Sub New(ByVal Answer As Func(Of Form, Boolean))
        _Answer = Answer
        _Timer.Start()
    End Sub

    ''' <summary>
    ''' Only this thread's windows count: others are left open by other tests. The answer runs
    ''' after the tick, so a window it opens gets ticks of its own.
    ''' </summary>
    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _Timer.Tick
        Dim Newest As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(Open) Not Open.InvokeRequired AndAlso Open.Visible AndAlso Not _Seen.Contains(Open))
        If Newest Is Nothing Then Return
        _Seen.Add(Newest)
        Newest.BeginInvoke(Sub() If Not _Answer(Newest) Then _Seen.Remove(Newest))
    End Sub

    ''' <summary>
    ''' Answers a message box: MsgBox returns Result once it closes.
    ''' </summary>
    Public Shared Function MessageBox(ByVal Box As Form, ByVal Result As DialogResult) As Boolean
        If Box.GetType.Name <> "MessageBoxForm" Then Return False
        Box.DialogResult = Result
        Return True
    End Function

    ''' <summary>
    ''' Answers a message box (MsgBox returns Result once it closes), noting its text in Texts.
    ''' </summary>
    Public Shared Function MessageBox(ByVal Box As Form, ByVal Result As DialogResult, ByVal Texts As List(Of String)) As Boolean
        If Box.GetType.Name <> "MessageBoxForm" Then Return False
        ' Mono's message box draws its text, kept in the field msgbox_text.
        Texts.Add(CStr(Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Box)))
        Box.DialogResult = Result
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _Timer.Dispose()
    End Sub
End Class

''' <summary>
''' Reaching into a window as its own code does: controls by name, members by reflection.
''' </summary>
Friend Module FormAccess
    <Runtime.CompilerServices.Extension()>
    Public Function Find(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
        Return DirectCast(Parent.Controls.Find(Name, True).Single, T)
    End Function

    ''' <summary>
    ''' Calls the form's non-public method of that name whose parameters take the arguments.
    ''' </summary>
    Public Function Invoke(ByVal Form As Form, ByVal Name As String, ByVal ParamArray Arguments As Object()) As Object
        Return Form.GetType.GetMethods(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).First(Function(m) m.Name = Name AndAlso m.GetParameters().Length = Arguments.Length AndAlso m.GetParameters().Zip(Arguments, Function(p, a) a Is Nothing OrElse p.ParameterType.IsInstanceOfType(a)).All(Function(ok) ok)).Invoke(Form, Arguments)
    End Function

    ''' <summary>
    ''' The form's non-public field; a WithEvents field is a property over "_" and its name.
    ''' </summary>
    Public Function Field(Of T)(ByVal Form As Form, ByVal Name As String) As T
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Return CType(If(Form.GetType.GetField(Name, Flags), Form.GetType.GetField("_" & Name, Flags)).GetValue(Form), T)
    End Function

    ''' <summary>
    ''' Pumps the thread's messages until Done holds, at most 30 seconds.
    ''' </summary>
    Public Sub WaitFor(ByVal Done As Func(Of Boolean))
        Dim Waited As Stopwatch = Stopwatch.StartNew
        While Not Done()
            If Waited.Elapsed.TotalSeconds > 30 Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub
End Module
