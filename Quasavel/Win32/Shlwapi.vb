Imports System.Runtime.InteropServices
Imports System.Text

Namespace Quasavel.Win32

    ''' <summary>
    ''' shlwapi.dll: file associations and indirect strings.
    ''' </summary>
    Public NotInheritable Class Shlwapi

        <Flags>
        Public Enum AssocF As Integer
            Open_ByExeName = &H2
        End Enum

        Public Enum AssocStr As Integer
            FriendlyAppName = 4
        End Enum

        <DllImport("shlwapi.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function AssocQueryString(ByVal flags As AssocF, ByVal str As AssocStr, ByVal pszAssoc As String, ByVal pszExtra As String, ByVal pszOut As StringBuilder, ByRef pcchOut As Integer) As Integer
        End Function

        <DllImport("shlwapi.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function SHLoadIndirectString(ByVal pszSource As String, ByVal pszOutBuf As StringBuilder, ByVal cchOutBuf As Integer, ByVal ppvReserved As IntPtr) As Integer
        End Function

    End Class

End Namespace
