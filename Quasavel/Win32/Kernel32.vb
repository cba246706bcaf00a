Imports System.Runtime.InteropServices

Namespace Quasavel.Win32

    ''' <summary>
    ''' kernel32.dll: global memory of clipboard and drag-and-drop data.
    ''' </summary>
    Public NotInheritable Class Kernel32

        <DllImport("kernel32.dll", SetLastError:=True)>
        Public Shared Function GlobalLock(ByVal hMem As IntPtr) As IntPtr
        End Function

        <DllImport("kernel32.dll", SetLastError:=True)>
        Public Shared Function GlobalUnlock(ByVal hMem As IntPtr) As Boolean
        End Function

    End Class

End Namespace
