Imports System.Runtime.InteropServices

Namespace Quasavel.Win32

    ''' <summary>
    ''' comctl32.dll: property sheet pages.
    ''' </summary>
    Public NotInheritable Class ComCtl32

        <DllImport("comctl32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Public Shared Function CreatePropertySheetPage(ByRef lppsp As PROPSHEETPAGE) As IntPtr
        End Function

    End Class

    <UnmanagedFunctionPointer(CallingConvention.Winapi)>
    Public Delegate Function DLGPROC(ByVal hwndDlg As IntPtr, ByVal msg As WindowMessages, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean

    <UnmanagedFunctionPointer(CallingConvention.Winapi)>
    Public Delegate Function LPFNPSPCALLBACK(ByVal hWnd As IntPtr, ByVal uMsg As PSPCB, ByRef ppsp As PROPSHEETPAGE) As UInteger

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure PROPSHEETPAGE
        Public dwSize As Integer
        Public dwFlags As PSP
        Public hInstance As IntPtr
        Public pszTemplate As IntPtr
        Public hIcon As IntPtr
        Public pszTitle As String
        Public pfnDlgProc As DLGPROC
        Public lParam As IntPtr
        Public pfnCallback As LPFNPSPCALLBACK
        Public pcRefParent As IntPtr
        Public pszHeaderTitle As IntPtr
        Public pszHeaderSubTitle As IntPtr
        Public hActCtx As IntPtr
    End Structure

    ''' <summary>
    ''' A DLGTEMPLATE with no controls, menu, class or title, followed by the DS_SETFONT point
    ''' size; the font name follows it in memory.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=2)>
    Public Structure DLGTEMPLATE
        Public style As DS
        Public dwExtendedStyle As UInteger
        Public cdit As Short
        Public x As Short
        Public y As Short
        Public cx As Short
        Public cy As Short
        Public menu As Short
        Public windowClass As Short
        Public title As Short
        Public fontPointSize As Short
    End Structure

    <Flags>
    Public Enum PSP As Integer
        PSP_DLGINDIRECT = &H1
        PSP_USETITLE = &H8
        PSP_USECALLBACK = &H80
    End Enum

    <Flags>
    Public Enum DS As UInteger
        DS_SETFONT = &H40
    End Enum

    Public Enum PSPCB As UInteger
        PSPCB_ADDREF = 0
        PSPCB_RELEASE = 1
        PSPCB_CREATE = 2
    End Enum

    Public Enum PSNRET As Integer
        PSNRET_NOERROR = 0
        PSNRET_INVALID = 1
        PSNRET_INVALID_NOCHANGEPAGE = 2
    End Enum

End Namespace
