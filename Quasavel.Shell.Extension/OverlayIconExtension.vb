' Supplies Explorer with an icon overlay for shared paths through the IShellOverlayIdentifier
' interface. The shell calls IsMemberOf for each item, and the overlay is used only when
' ChannelHelper.CheckPathAllSharing returns True for that path. GetOverlayInfo tells the shell
' which icon file and index to draw, and GetPriority ranks this overlay against others.
' RegisterServer and UnregisterServer run at COM registration and add or remove the
' ShellIconOverlayIdentifiers subkey that names this class by its GUID; both read the GUID and
' display name from the class attributes.
Imports Quasavel.Win32
Imports Quasavel.Win32.Shell32
Imports System.Runtime.InteropServices
Imports System.Text

<Guid("5D0FC981-D9EB-41f2-A419-9477F1429F38"), ComVisible(True), System.ComponentModel.DisplayName("Quasavel Overlay Icon")>
Public Class OverlayIconExtension
    Implements IShellOverlayIdentifier

    Function GetOverlayInfo(ByVal pwszIconFile As System.IntPtr, ByVal cchMax As Integer, ByRef pIndex As Integer, ByRef pdwFlags As ISIOI) As HRESULT Implements IShellOverlayIdentifier.GetOverlayInfo

        Dim iconFile As String = Environment.RegistryInfo(Environment.RegistryInfoType.NetworkPath)
        ' The buffer holds cchMax UTF-16 characters at two bytes each, so cchMax = 260 gives 520
        ' bytes; it starts zero-filled, so the bytes left over after a shorter path act as the
        ' null terminator.
        Dim bytes As Byte() = New Byte(cchMax * 2 - 1) {}
        Encoding.Unicode.GetBytes(iconFile, 0, iconFile.Length, bytes, 0)
        ' The whole buffer is copied, not just the encoded path, so the trailing zeros reach the
        ' shell's string.
        System.Runtime.InteropServices.Marshal.Copy(bytes, 0, pwszIconFile, bytes.Length)

        ' Index 0 is the first icon in the file; ISIOI_ICONINDEX tells the shell to read pIndex,
        ' and ISIOI_ICONFILE tells it to read the path.
        pIndex = 0
        pdwFlags = ISIOI.ISIOI_ICONFILE Or ISIOI.ISIOI_ICONINDEX

        Return HRESULT.S_OK
    End Function

    Function GetPriority(ByRef pPriority As Integer) As HRESULT Implements IShellOverlayIdentifier.GetPriority
        ' Zero is the highest rank in the shell's 0 to 100 overlay priority range.
        pPriority = 0
        Return HRESULT.S_OK
    End Function

    Function IsMemberOf(ByVal pwszPath As String, ByVal dwAttrib As Integer) As HRESULT Implements IShellOverlayIdentifier.IsMemberOf
        ' Shared paths get the overlay; without the service none does, as Explorer must get no exception.
        Try
            ' dwAttrib is not consulted; the answer rests on the path alone.
            If ChannelHelper.CheckPathAllSharing(pwszPath) Then Return HRESULT.S_OK
        Catch ex As Exception
        End Try
        Return HRESULT.S_FALSE
    End Function


    <ComRegisterFunction()>
    Private Shared Sub RegisterServer(ByVal ClassKey As String)
        Try
            Dim displayName As String = Nothing
            Dim objs As Object() = GetType(OverlayIconExtension).GetCustomAttributes(GetType(System.ComponentModel.DisplayNameAttribute), False)
            If objs.Length = 1 Then
                displayName = (TryCast(objs(0), System.ComponentModel.DisplayNameAttribute)).DisplayName
            End If

            Dim guid As String = Nothing
            objs = GetType(OverlayIconExtension).GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)
            If objs.Length = 1 Then
                guid = [String].Format("{{{0}}}", TryCast(objs(0), System.Runtime.InteropServices.GuidAttribute).Value)
            End If

            ' Registration stops here, before any registry write, if either attribute is missing.
            If [String].IsNullOrEmpty(guid) OrElse [String].IsNullOrEmpty(displayName) Then
                Throw New System.Exception("Guid and DisplayName Attributes Must be set")
            End If


            ' The subkey is named after the display name and its default value is the braced GUID,
            ' e.g. "{5D0FC981-D9EB-41f2-A419-9477F1429F38}". Errors are thrown on, so RegAsm
            ' reports them.
            My.Computer.Registry.SetValue(String.Format("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers\{0}", displayName), "", guid)
        Catch
            Throw
        End Try
    End Sub

    <ComUnregisterFunction()>
    Private Shared Sub UnregisterServer(ByVal ClassKey As String)
        Dim displayName As String = Nothing
        Dim objs As Object() = GetType(OverlayIconExtension).GetCustomAttributes(GetType(System.ComponentModel.DisplayNameAttribute), False)
        If objs.Length = 1 Then
            displayName = (TryCast(objs(0), System.ComponentModel.DisplayNameAttribute)).DisplayName
        End If

        Dim guid As String = Nothing
        objs = GetType(OverlayIconExtension).GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)
        If (objs.Length = 1) Then
            guid = [String].Format("{{{0}}}", TryCast(objs(0), GuidAttribute).Value)
        End If

        If [String].IsNullOrEmpty(guid) OrElse [String].IsNullOrEmpty(displayName) Then
            Throw New System.Exception("Guid and DisplayName Attributes Must be set")
        End If

        Try
            ' If the key is absent, OpenSubKey yields Nothing and the next call throws; the Catch
            ' swallows it, so unregistering twice does not fail.
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\ShellIconOverlayIdentifiers", True)
                key.DeleteSubKey(displayName)
            End Using
        Catch ex As Exception
        End Try
    End Sub

End Class
