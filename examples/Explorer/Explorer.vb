' Stand-in for Windows Explorer, the host that loads the shell extension: it does Explorer's part
' and no more. It registers the extension through the RegAsm stand-in, creates each registered
' handler from its CLSID key, hands it the selected paths through IShellExtInit (a DROPFILES
' block), and calls it as Explorer does, printing what each call returned.
' Usage: Explorer.exe register|unregister <Quasavel.Shell.Extension.dll>
'        Explorer.exe menu <paths...>            QueryContextMenu and GetCommandString
'        Explorer.exe invoke <Verb> <paths...>   InvokeCommand with a ContextMenuItem verb
'        Explorer.exe properties <paths...>      AddPages, the page shown in a window
'        Explorer.exe overlay <path>             GetOverlayInfo, GetPriority, IsMemberOf
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports Microsoft.Win32
Imports Quasavel.Win32

Module Explorer
    Private ReadOnly _Pages As New List(Of PROPSHEETPAGE)

    <STAThread()>
    Function Main(ByVal Args As String()) As Integer
        Select Case Args(0)
            Case "register", "unregister"
                Dim RegAsm As Process = Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RegAsm.exe"), String.Format("/nologo /codebase {0}""{1}""", If(Args(0) = "unregister", "/unregister ", ""), Path.GetFullPath(Args(1))))
                RegAsm.WaitForExit()
                Console.WriteLine("RegAsm {0}: exit code {1}", Args(0), RegAsm.ExitCode)
                Return RegAsm.ExitCode
            Case "menu"
                For Each Menu As IContextMenu In CreateHandlers("HKEY_CLASSES_ROOT\*\shellex\ContextMenuHandlers", Args.Skip(1).ToArray)
                    Console.WriteLine("QueryContextMenu: {0}", Menu.QueryContextMenu(User32.CreatePopupMenu(), 0, 1, &H7FFF, CMF.NORMAL))
                    For Each Item As ContextMenuItem In [Enum].GetValues(GetType(ContextMenuItem))
                        Dim Buffer As IntPtr = Marshal.AllocHGlobal(260 * 2)
                        Menu.GetCommandString(Item, GCS.VERBW, 0, Buffer, 260)
                        Console.WriteLine("GetCommandString({0}): {1}", Item, Marshal.PtrToStringUni(Buffer))
                        Marshal.FreeHGlobal(Buffer)
                    Next
                Next
            Case "invoke"
                For Each Menu As IContextMenu In CreateHandlers("HKEY_CLASSES_ROOT\*\shellex\ContextMenuHandlers", Args.Skip(2).ToArray)
                    Dim Info As New CMINVOKECOMMANDINFO With {.lpVerb = [Enum].Parse(GetType(ContextMenuItem), Args(1))}
                    Info.cbSize = Marshal.SizeOf(Info)
                    Dim InfoPtr As IntPtr = Marshal.AllocHGlobal(Info.cbSize)
                    Marshal.StructureToPtr(Info, InfoPtr, False)
                    Menu.InvokeCommand(InfoPtr)
                    Console.WriteLine("InvokeCommand({0}): done", Args(1))
                Next
            Case "properties"
                Dim AddPage As New FNADDPROPSHEETPAGE(AddressOf AddPropertySheetPage)
                For Each Sheet As IShellPropSheetExt In CreateHandlers("HKEY_CLASSES_ROOT\*\shellex\PropertySheetHandlers", Args.Skip(1).ToArray)
                    Console.WriteLine("AddPages: {0}", Sheet.AddPages(Marshal.GetFunctionPointerForDelegate(AddPage), IntPtr.Zero))
                Next
                Console.WriteLine("Pages: {0}", _Pages.Count)
                If _Pages.Count > 0 Then ShowPages()
            Case "overlay"
                For Each Overlay As IShellOverlayIdentifier In CreateHandlers("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers", Nothing)
                    Dim IconFile As IntPtr = Marshal.AllocHGlobal(260 * 2), Index As Integer, Flags As ISIOI, Priority As Integer
                    Console.WriteLine("GetOverlayInfo: {0} {1} index {2} flags {3}", Overlay.GetOverlayInfo(IconFile, 260, Index, Flags), Marshal.PtrToStringUni(IconFile), Index, Flags)
                    Console.WriteLine("GetPriority: {0} {1}", Overlay.GetPriority(Priority), Priority)
                    Console.WriteLine("IsMemberOf({0}): {1}", Args(1), Overlay.IsMemberOf(Args(1), 0))
                Next
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Creates every handler registered under the key, as Explorer does: the handler key holds
    ''' the CLSID, whose InprocServer32 key names the class and the assembly's code base. Paths,
    ''' when given, are handed in through IShellExtInit.
    ''' </summary>
    Private Function CreateHandlers(ByVal HandlersKey As String, ByVal Paths As String()) As List(Of Object)
        Dim Handlers As New List(Of Object)
        Dim Root As RegistryKey = If(HandlersKey.StartsWith("HKEY_CLASSES_ROOT"), Registry.ClassesRoot, Registry.LocalMachine)
        Using Key As RegistryKey = Root.OpenSubKey(HandlersKey.Substring(HandlersKey.IndexOf("\"c) + 1))
            For Each Name As String In If(Key Is Nothing, New String() {}, Key.GetSubKeyNames)
                Dim Clsid As String = CStr(Registry.GetValue(String.Format("{0}\{1}", HandlersKey, Name), "", Nothing))
                Using Server As RegistryKey = Registry.ClassesRoot.OpenSubKey(String.Format("CLSID\{0}\InprocServer32", Clsid.ToUpperInvariant))
                    If Server Is Nothing Then Continue For
                    Dim Handler As Object = Assembly.LoadFrom(New Uri(CStr(Server.GetValue("CodeBase"))).LocalPath).CreateInstance(CStr(Server.GetValue("Class")))
                    Console.WriteLine("{0}: {1}", Name, Handler.GetType.FullName)
                    If Paths IsNot Nothing Then
                        Console.WriteLine("Initialize: {0}", DirectCast(Handler, IShellExtInit).Initialize(IntPtr.Zero, New DropFilesDataObject(Paths), IntPtr.Zero))
                    End If
                    Handlers.Add(Handler)
                End Using
            Next
        End Using
        Return Handlers
    End Function

    Private Function AddPropertySheetPage(ByVal hPage As IntPtr, ByVal lParam As IntPtr) As Boolean
        _Pages.Add(DirectCast(Marshal.PtrToStructure(hPage, GetType(PROPSHEETPAGE)), PROPSHEETPAGE))
        Return True
    End Function

    ''' <summary>
    ''' The property sheet: a window with a tab per page; each page's dialog procedure gets
    ''' WM_INITDIALOG and its control is placed on the tab.
    ''' </summary>
    Private Sub ShowPages()
        Dim Sheet As New Form With {.Text = "Properties", .Size = New Size(420, 480)}
        Dim Tabs As New TabControl With {.Dock = DockStyle.Fill}
        Sheet.Controls.Add(Tabs)
        For Each Page As PROPSHEETPAGE In _Pages
            Dim Tab As New TabPage(Page.pszTitle)
            Tabs.TabPages.Add(Tab)
            Page.pfnCallback(IntPtr.Zero, PSPCB.PSPCB_CREATE, Page)
            Page.pfnDlgProc(Tab.Handle, WindowMessages.WM_INITDIALOG, IntPtr.Zero, IntPtr.Zero)
            Dim PageControl As Control = DirectCast(Page.pfnDlgProc.Target, Control)
            PageControl.Dock = DockStyle.Fill
            Tab.Controls.Add(PageControl)
            Console.WriteLine("Page ""{0}"": {1}", Page.pszTitle, String.Join(", ", PageControl.Controls.Cast(Of Control).Select(Function(Child) Child.GetType.Name)))
        Next
        Application.Run(Sheet)
    End Sub

    ''' <summary>
    ''' The selection as Explorer hands it over: CF_HDROP data, a DROPFILES block with wide names.
    ''' </summary>
    Private Class DropFilesDataObject
        Implements IDataObject
        Private ReadOnly _Paths As String()

        Public Sub New(ByVal Paths As String())
            _Paths = Paths
        End Sub

        Public Sub GetData(ByRef format As FORMATETC, ByRef medium As STGMEDIUM) Implements IDataObject.GetData
            Dim Names As Byte() = Text.Encoding.Unicode.GetBytes(String.Concat(_Paths.Select(Function(Item) Item & vbNullChar)) & vbNullChar)
            Dim Block As IntPtr = Marshal.AllocHGlobal(20 + Names.Length)
            Marshal.WriteInt32(Block, 0, 20)
            Marshal.WriteInt64(Block, 4, 0)
            Marshal.WriteInt32(Block, 12, 0)
            Marshal.WriteInt32(Block, 16, 1)
            Marshal.Copy(Names, 0, Block + 20, Names.Length)
            medium = New STGMEDIUM With {.tymed = TYMED.TYMED_HGLOBAL, .unionmember = Block}
        End Sub

        Public Sub GetDataHere(ByRef format As FORMATETC, ByRef medium As STGMEDIUM) Implements IDataObject.GetDataHere
            Throw New NotImplementedException
        End Sub
        Public Function QueryGetData(ByRef format As FORMATETC) As Integer Implements IDataObject.QueryGetData
            Return If(format.cfFormat = 15, 0, 1)
        End Function
        Public Function GetCanonicalFormatEtc(ByRef formatIn As FORMATETC, ByRef formatOut As FORMATETC) As Integer Implements IDataObject.GetCanonicalFormatEtc
            Throw New NotImplementedException
        End Function
        Public Sub SetData(ByRef formatIn As FORMATETC, ByRef medium As STGMEDIUM, ByVal release As Boolean) Implements IDataObject.SetData
            Throw New NotImplementedException
        End Sub
        Public Function EnumFormatEtc(ByVal direction As DATADIR) As IEnumFORMATETC Implements IDataObject.EnumFormatEtc
            Throw New NotImplementedException
        End Function
        Public Function DAdvise(ByRef pFormatetc As FORMATETC, ByVal advf As ADVF, ByVal adviseSink As IAdviseSink, ByRef connection As Integer) As Integer Implements IDataObject.DAdvise
            Throw New NotImplementedException
        End Function
        Public Sub DUnadvise(ByVal connection As Integer) Implements IDataObject.DUnadvise
            Throw New NotImplementedException
        End Sub
        Public Function EnumDAdvise(ByRef enumAdvise As IEnumSTATDATA) As Integer Implements IDataObject.EnumDAdvise
            Throw New NotImplementedException
        End Function
    End Class
End Module
