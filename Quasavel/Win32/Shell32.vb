Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

Namespace Quasavel.Win32

    ''' <summary>
    ''' shell32.dll: shell notifications and icon extraction.
    ''' </summary>
    Public NotInheritable Class Shell32

        Public Enum HChangeNotifyEventID As Integer
            SHCNE_ASSOCCHANGED = &H8000000
        End Enum

        Public Enum HChangeNotifyFlags As UInteger
            SHCNF_IDLIST = &H0
        End Enum

        <DllImport("shell32.dll")>
        Public Shared Sub SHChangeNotify(ByVal wEventId As HChangeNotifyEventID, ByVal uFlags As HChangeNotifyFlags, ByVal dwItem1 As IntPtr, ByVal dwItem2 As IntPtr)
        End Sub

        <DllImport("shell32.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function ExtractIconEx(ByVal lpszFile As String, ByVal nIconIndex As Integer, ByRef phiconLarge As IntPtr, ByVal phiconSmall As IntPtr, ByVal nIcons As UInteger) As UInteger
        End Function

    End Class

    Public Enum HRESULT As Integer
        S_OK = 0
        S_FALSE = 1
    End Enum

    ''' <summary>
    ''' Command offsets from idCmdFirst of the Quasavel context menu items.
    ''' </summary>
    Public Enum ContextMenuItem As Integer
        BrowseItem = 1
        CopyURLItem
        RemoveSharingItem
        SharingToPlurkItem
        SharingToFacebookItem
        SharingToQuasavelItem
        AdjustDiskSizeItem
        DevelopModeItem
        SettingItem
    End Enum

    <Flags>
    Public Enum CMF As UInteger
        NORMAL = &H0
        DEFAULTONLY = &H1
    End Enum

    <Flags>
    Public Enum GCS As UInteger
        VERBW = &H4
    End Enum

    <Flags>
    Public Enum ISIOI As Integer
        ISIOI_ICONFILE = &H1
        ISIOI_ICONINDEX = &H2
    End Enum

    <StructLayout(LayoutKind.Sequential)>
    Public Structure CMINVOKECOMMANDINFO
        Public cbSize As Integer
        Public fMask As Integer
        Public hwnd As IntPtr
        Private _lpVerb As IntPtr
        Public lpParameters As IntPtr
        Public lpDirectory As IntPtr
        Public nShow As Integer
        Public dwHotKey As Integer
        Public hIcon As IntPtr

        ''' <summary>
        ''' The verb: a command offset from idCmdFirst, or the address of a verb string.
        ''' </summary>
        Public Property lpVerb As Long
            Get
                Return _lpVerb.ToInt64
            End Get
            Set(value As Long)
                _lpVerb = New IntPtr(value)
            End Set
        End Property
    End Structure

    <UnmanagedFunctionPointer(CallingConvention.Winapi)>
    Public Delegate Function FNADDPROPSHEETPAGE(ByVal hPage As IntPtr, ByVal lParam As IntPtr) As Boolean

    <ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("000214E8-0000-0000-C000-000000000046")>
    Public Interface IShellExtInit
        <PreserveSig>
        Function Initialize(ByVal pidlFolder As IntPtr, <MarshalAs(UnmanagedType.Interface)> ByVal pDataObj As IDataObject, ByVal hKeyProgID As IntPtr) As HRESULT
    End Interface

    <ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("000214E4-0000-0000-C000-000000000046")>
    Public Interface IContextMenu
        <PreserveSig>
        Function QueryContextMenu(ByVal hmenu As HMenu, ByVal iMenu As UInteger, ByVal idCmdFirst As UInteger, ByVal idCmdLast As UInteger, ByVal uFlags As CMF) As Integer
        Sub InvokeCommand(ByVal pici As IntPtr)
        Sub GetCommandString(ByVal idcmd As UInteger, ByVal uflags As GCS, ByVal reserved As UInteger, ByVal commandstring As IntPtr, ByVal cchMax As Integer)
    End Interface

    <ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("000214E9-0000-0000-C000-000000000046")>
    Public Interface IShellPropSheetExt
        <PreserveSig>
        Function AddPages(ByVal pfnAddPage As IntPtr, ByVal lParam As IntPtr) As HRESULT
        <PreserveSig>
        Function ReplacePage(ByVal uPageID As UInteger, ByVal pfnReplaceWith As IntPtr, ByVal lParam As IntPtr) As HRESULT
    End Interface

    <ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("0C6C4200-C589-11D0-999A-00C04FD655E1")>
    Public Interface IShellOverlayIdentifier
        <PreserveSig>
        Function IsMemberOf(<MarshalAs(UnmanagedType.LPWStr)> ByVal pwszPath As String, ByVal dwAttrib As Integer) As HRESULT
        <PreserveSig>
        Function GetOverlayInfo(ByVal pwszIconFile As IntPtr, ByVal cchMax As Integer, ByRef pIndex As Integer, ByRef pdwFlags As ISIOI) As HRESULT
        <PreserveSig>
        Function GetPriority(ByRef pPriority As Integer) As HRESULT
    End Interface

    ''' <summary>
    ''' Base of the shell extensions that Explorer initializes with the selected items: reads
    ''' the paths of the CF_HDROP data (a DROPFILES block) into Paths, then calls Initialize().
    ''' </summary>
    Public MustInherit Class ShellExtInit
        Implements IShellExtInit

        Private Const CF_HDROP As Short = 15

        ''' <summary>
        ''' The selected paths, empty until the shell has called Initialize.
        ''' </summary>
        Protected Paths As String() = New String() {}

        Private Function IShellExtInit_Initialize(ByVal pidlFolder As IntPtr, ByVal pDataObj As IDataObject, ByVal hKeyProgID As IntPtr) As HRESULT Implements IShellExtInit.Initialize
            If pDataObj IsNot Nothing Then
                Dim Format As New FORMATETC With {.cfFormat = CF_HDROP, .dwAspect = DVASPECT.DVASPECT_CONTENT, .lindex = -1, .tymed = TYMED.TYMED_HGLOBAL}
                Dim Medium As STGMEDIUM
                pDataObj.GetData(Format, Medium)
                Paths = ReadDropFiles(Medium.unionmember)
            End If
            Initialize()
            Return HRESULT.S_OK
        End Function

        ''' <summary>
        ''' DROPFILES: DWORD pFiles (offset of the names), POINT pt, BOOL fNC, BOOL fWide; then
        ''' the names, each NUL-ended, the list ended by a second NUL.
        ''' </summary>
        Private Shared Function ReadDropFiles(ByVal DropFiles As IntPtr) As String()
            Dim Offset As Integer = Marshal.ReadInt32(DropFiles, 0)
            Dim Wide As Boolean = Marshal.ReadInt32(DropFiles, 16) <> 0
            Dim Result As New List(Of String)
            Dim p As IntPtr = DropFiles + Offset
            Do
                Dim Name As String = If(Wide, Marshal.PtrToStringUni(p), Marshal.PtrToStringAnsi(p))
                If String.IsNullOrEmpty(Name) Then Exit Do
                Result.Add(Name)
                p += If(Wide, (Name.Length + 1) * 2, System.Text.Encoding.Default.GetByteCount(Name) + 1)
            Loop
            Return Result.ToArray
        End Function

        ''' <summary>
        ''' Called once Paths holds the selection.
        ''' </summary>
        Protected Overridable Sub Initialize()
        End Sub

    End Class

End Namespace
