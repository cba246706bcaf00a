Imports Microsoft.Win32

Namespace Quasavel.Shell
    ''' <summary>
    ''' Install facts for the shell extension. Placed in Quasavel.Shell so that only the shell
    ''' extension (namespace Quasavel.Shell.Extension) sees this Environment before
    ''' System.Environment; the UI and the service, which import Quasavel, keep System's.
    ''' </summary>
    Public NotInheritable Class Environment
        Private Sub New()
        End Sub

        Public Enum RegistryInfoType
            ''' <summary>The install folder, ending in "\".</summary>
            InstallPath
            ''' <summary>The icon file drawn over shared items.</summary>
            NetworkPath
        End Enum

        Public Enum SystemInfoType
            ''' <summary>The name of the user interface program.</summary>
            ProductName
        End Enum

        ''' <summary>The key the service installer writes.</summary>
        Private Const LiveKey As String = "HKEY_LOCAL_MACHINE\Software\Quasavel\Live"

        ''' <summary>
        ''' Read from what the service installer writes under HKLM\Software\Quasavel\Live:
        ''' InstallPath is the folder of its FileList value ("C:\Q\FileList.ini" gives "C:\Q\"),
        ''' NetworkPath its OverlayIcon value. Empty when the value is missing.
        ''' </summary>
        Public Shared Function RegistryInfo(ByVal Type As RegistryInfoType) As String
            If Type = RegistryInfoType.InstallPath Then
                Dim FileList As String = ReadLiveValue("FileList")
                Return FileList.Substring(0, FileList.LastIndexOf("\"c) + 1)
            End If
            Return ReadLiveValue("OverlayIcon")
        End Function

        Private Shared Function ReadLiveValue(ByVal Name As String) As String
            Return If(CStr(Registry.GetValue(LiveKey, Name, Nothing)), String.Empty)
        End Function

        Public Shared Function SystemInfo(ByVal Type As SystemInfoType) As String
            Return "LordaRel"
        End Function
    End Class
End Namespace
