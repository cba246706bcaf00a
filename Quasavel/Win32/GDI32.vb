Imports System.Runtime.InteropServices

Namespace Quasavel.Win32

    ''' <summary>
    ''' gdi32.dll: GDI objects.
    ''' </summary>
    Public NotInheritable Class GDI32

        <DllImport("gdi32.dll", SetLastError:=True)>
        Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
        End Function

    End Class

End Namespace
