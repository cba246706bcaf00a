Imports System.Runtime.InteropServices

Namespace Quasavel.Win32

    ''' <summary>
    ''' uxtheme.dll: visual styles.
    ''' </summary>
    Public NotInheritable Class Uxtheme

        <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function SetWindowTheme(ByVal hWnd As IntPtr, ByVal pszSubAppName As String, ByVal pszSubIdList As String) As Integer
        End Function

    End Class

End Namespace
