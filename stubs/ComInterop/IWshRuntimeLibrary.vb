' Stand-in for the Windows Script Host object model (IWshRuntimeLibrary), which has no package:
' the interfaces only, with the members the project calls. No class here creates a shortcut.
Imports System.Runtime.InteropServices

Namespace IWshRuntimeLibrary
    <ComImport(), Guid("41904400-BE18-11D3-A28B-00104BD35090")>
    Public Interface WshShell
        Function CreateShortcut(ByVal PathLink As String) As Object
    End Interface

    <ComImport(), Guid("F935DC23-1CF0-11D0-ADB9-00C04FD58A0B")>
    Public Interface WshShortcut
        Property TargetPath As String
        Property Arguments As String
        Property WorkingDirectory As String
        Sub Save()
    End Interface
End Namespace
