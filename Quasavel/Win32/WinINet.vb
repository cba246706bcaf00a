Imports System.Runtime.InteropServices

Namespace Quasavel.Win32

    ''' <summary>
    ''' wininet.dll: Internet options of the process.
    ''' </summary>
    Public NotInheritable Class WinINet

        <DllImport("wininet.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Public Shared Function InternetSetOption(ByVal hInternet As IntPtr, ByVal dwOption As InternetOption, ByRef lpBuffer As InternetSuppress, ByVal dwBufferLength As Integer) As Boolean
        End Function

    End Class

    Public Enum InternetOption As Integer
        INTERNET_OPTION_SUPPRESS_BEHAVIOR = 81
    End Enum

    Public Enum InternetSuppress As Integer
        INTERNET_SUPPRESS_COOKIE_PERSIST = 3
    End Enum

End Namespace
