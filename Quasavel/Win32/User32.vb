Imports System.Runtime.InteropServices

Namespace Quasavel.Win32

    ''' <summary>
    ''' user32.dll: menus, window parenting, icons, gestures and DDE.
    ''' </summary>
    Public NotInheritable Class User32

        <DllImport("user32.dll", SetLastError:=True)>
        Public Shared Function CreatePopupMenu() As HMenu
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Public Shared Function InsertMenu(ByVal hMenu As HMenu, ByVal uPosition As UInteger, ByVal uFlags As MF, ByVal uIDNewItem As IntPtr, ByVal lpNewItem As String) As Boolean
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Public Shared Function InsertMenuItem(ByVal hMenu As HMenu, ByVal uItem As UInteger, ByVal fByPosition As Boolean, ByRef lpmii As MENUITEMINFO) As Boolean
        End Function

        <DllImport("user32.dll", SetLastError:=True)>
        Public Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll", SetLastError:=True)>
        Public Shared Function GetParent(ByVal hWnd As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Public Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
        End Function

        <DllImport("user32.dll", SetLastError:=True)>
        Public Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll", SetLastError:=True)>
        Public Shared Function GetGestureInfo(ByVal hGestureInfo As IntPtr, ByRef pGestureInfo As GESTUREINFO) As Boolean
        End Function

        <DllImport("user32.dll", SetLastError:=True)>
        Public Shared Function CloseGestureInfoHandle(ByVal hGestureInfo As IntPtr) As Boolean
        End Function

        Public Delegate Function DdeCallback(ByVal uType As Integer, ByVal uFmt As Integer, ByVal hconv As IntPtr, ByVal hsz1 As IntPtr, ByVal hsz2 As IntPtr, ByVal hdata As IntPtr, ByVal dwData1 As IntPtr, ByVal dwData2 As IntPtr) As IntPtr

        Public Const APPCMD_CLIENTONLY As Integer = &H10
        Public Const CP_WINUNICODE As Integer = 1200
        Public Const XTYP_EXECUTE As Integer = &H4050

        <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function DdeInitialize(ByRef pidInst As Integer, ByVal pfnCallback As DdeCallback, ByVal afCmd As Integer, ByVal ulRes As Integer) As Integer
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function DdeCreateStringHandle(ByVal idInst As Integer, ByVal psz As String, ByVal iCodePage As Integer) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function DdeFreeStringHandle(ByVal idInst As Integer, ByVal hsz As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll")>
        Public Shared Function DdeConnect(ByVal idInst As Integer, ByVal hszService As IntPtr, ByVal hszTopic As IntPtr, ByVal pCC As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function DdeClientTransaction(ByVal pData As Byte(), ByVal cbData As Integer, ByVal hConv As IntPtr, ByVal hszItem As IntPtr, ByVal wFmt As Integer, ByVal wType As Integer, ByVal dwTimeout As Integer, ByRef pdwResult As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function DdeDisconnect(ByVal hConv As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll")>
        Public Shared Function DdeUninitialize(ByVal idInst As Integer) As Boolean
        End Function

    End Class

    ''' <summary>
    ''' A menu handle (HMENU).
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure HMenu
        Public handle As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure MENUITEMINFO
        Public cbSize As UInteger
        Public fMask As MIIM
        Public fType As UInteger
        Public fState As MFS
        Public wID As UInteger
        Public hSubMenu As HMenu
        Public hbmpChecked As IntPtr
        Public hbmpUnchecked As IntPtr
        Public dwItemData As IntPtr
        Public dwTypeData As String
        Public cch As UInteger
        Public hbmpItem As IntPtr
    End Structure

    <Flags>
    Public Enum MIIM As UInteger
        STATE = &H1
        ID = &H2
        SUBMENU = &H4
        CHECKMARKS = &H8
        TYPE = &H10
    End Enum

    <Flags>
    Public Enum MF As UInteger
        BYPOSITION = &H400
        SEPARATOR = &H800
    End Enum

    <Flags>
    Public Enum MFS As UInteger
        CHECKED = &H8
    End Enum

    Public Enum WindowMessages As Integer
        WM_PAINT = &HF
        WM_NOTIFY = &H4E
        WM_INITDIALOG = &H110
        WM_GESTURE = &H119
    End Enum

    <StructLayout(LayoutKind.Sequential)>
    Public Structure NMHDR
        Public hwndFrom As IntPtr
        Public idFrom As IntPtr
        Public code As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure GESTUREINFO
        Public cbSize As Integer
        Public dwFlags As Integer
        Public dwID As Integer
        Public hwndTarget As IntPtr
        Public x As Short
        Public y As Short
        Public dwInstanceID As Integer
        Public dwSequenceID As Integer
        Public ullArguments As Long
        Public cbExtraArgs As Integer
    End Structure

End Namespace
