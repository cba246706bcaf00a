' Adds a custom page to the shell's Properties dialog for items on fixed drives, choosing a files
' page or a folder page from the sharing state of the selected paths. AddPages reads the Paths
' strings from the ShellExtInit base and wraps the chosen user control in a PropertySheetControl.
' It then turns that control's PROPSHEETPAGE into a page handle and passes it to the shell's
' add-page callback. RegisterServer writes the Approved value and six PropertySheetHandlers
' subkeys, all named from the class's DisplayName and Guid attributes; UnregisterServer removes
' the value, and RemoveKey deletes the subkeys.
Imports System.Runtime.InteropServices
Imports Quasavel.Win32
Imports Quasavel.Win32.Shell32
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Reflection

<System.ComponentModel.DisplayName("Quasavel Shell Property Extention"), ComVisible(True), Guid("B8BF57F8-238F-429E-AFBD-17045F3D0637")>
Public Class PropertySheetExtension
    Inherits ShellExtInit
    Implements IShellPropSheetExt

    ''' <summary>
    ''' Nothing is prepared here; AddPages reads Paths directly each time it is called.
    ''' </summary>
    Protected Overrides Sub Initialize()

    End Sub

    Public Function AddPages(ByVal pfnAddPage As IntPtr, ByVal lParam As IntPtr) As Win32.HRESULT Implements IShellPropSheetExt.AddPages

        Try
            If Paths.Length > 0 Then
                ' The drive comes from the first character of the first path only, so
                ' "C:\Data\a.txt" gives drive C; the drives of the other paths are not checked.
                Dim drInfo As New System.IO.DriveInfo(Paths(0)(0))
                ' Returning S_OK without calling the add-page callback leaves the dialog without
                ' this page.
                If drInfo.DriveType <> IO.DriveType.Fixed OrElse drInfo.IsQuasavelDrive Then
                    Return HRESULT.S_OK
                End If
                For Each Path As String In Paths
                    ' A single UNC path or ignored path drops the page for the whole selection.
                    If Path.StartsWith("\\") OrElse Quasavel.Net.Live.IgnorePath.IsIgnore(Path, True) Then
                        Return HRESULT.S_OK
                    End If
                Next
                Dim Control As PropertySheetControl = Nothing
                ' if there is at least a file
                For Each Path As String In Paths
                    ' A files page is built at the first path that is an existing file, is shared,
                    ' or is unshared with an empty RecoverSharingList; only an unshared path with
                    ' a nonempty sharing list is skipped. For example, one unshared folder whose
                    ' list holds one entry reaches the end of the loop with Control still Nothing,
                    ' so it gets the folder page.
                    If My.Computer.FileSystem.FileExists(Path) Then
                    ElseIf Not ChannelHelper.CheckPathSharing(Path) Then
                        'this is needed because files inside a share folder
                        ' Aren't shared but their folder is
                        If ChannelHelper.RecoverSharingList(Path).Length <> 0 Then
                            Continue For
                        End If
                    End If
                    ' The control receives every path, not only the one that matched.
                    Control = New PropertySheetControl(New FilesPropertySheetControl(Paths))
                    Exit For
                Next
                If Control Is Nothing Then
                    Control = New PropertySheetControl(New FolderPropertySheetControl(Paths))
                End If

                ' GetPropSheetPage adds the control to the shared list and allocates the dialog
                ' template that the page's release callback frees; the tab title is the entry
                ' assembly's product name.
                Dim hPage As IntPtr = Win32.ComCtl32.CreatePropertySheetPage(Control.GetPropSheetPage(System.Reflection.Assembly.GetEntryAssembly.GetAttribute(Of AssemblyProductAttribute).Product))

                ' pfnAddPage is a native function pointer from the shell; it is wrapped as a
                ' delegate and called with the page handle and the shell's own lParam, and its
                ' result is not checked.
                Dim addPage As FNADDPROPSHEETPAGE = DirectCast(Marshal.GetDelegateForFunctionPointer(pfnAddPage, GetType(FNADDPROPSHEETPAGE)), FNADDPROPSHEETPAGE)
                addPage(hPage, lParam)

            End If
        Catch ex As Exception

        End Try
        ' Every path through AddPages, including a caught exception, returns S_OK, so a failure
        ' means only that the page is missing, not an error in Explorer.
        Return HRESULT.S_OK
    End Function

    ''' <summary>
    ''' No page is replaced; the call reports success and changes nothing.
    ''' </summary>
    Public Function ReplacePage(ByVal uPageId As UInteger, ByVal pfnReplaceWith As IntPtr, ByVal lParam As IntPtr) As Win32.HRESULT Implements IShellPropSheetExt.ReplacePage
        Return HRESULT.S_OK
    End Function

    <ComRegisterFunction()>
    Private Shared Sub RegisterServer(ByVal ClassKey As String)
        Try
            Dim displayName As String = Nothing
            Dim objs As Object() = GetType(PropertySheetExtension).GetCustomAttributes(GetType(DisplayNameAttribute), False)
            If (objs.Length = 1) Then
                displayName = (TryCast(objs(0), DisplayNameAttribute)).DisplayName
            End If

            Dim guid As String = Nothing
            objs = GetType(PropertySheetExtension).GetCustomAttributes(GetType(GuidAttribute), False)
            If (objs.Length = 1) Then
                guid = [String].Format("{{{0}}}", TryCast(objs(0), GuidAttribute).Value)
            End If

            ' A missing attribute throws before the first registry write.
            If [String].IsNullOrEmpty(guid) OrElse [String].IsNullOrEmpty(displayName) Then
                Throw New System.Exception("Guid and DisplayName Attributes Must be set")
            End If


            ' Lists the GUID under Approved with the display name as data, then hooks the same
            ' GUID into six shell classes. A failure stops the remaining writes and is thrown on,
            ' so RegAsm reports it; earlier keys may remain.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", guid, displayName)

            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\*\shellex\PropertySheetHandlers\{0}", displayName), "", guid)
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\AllFileSystemObjects\shellex\PropertySheetHandlers\{0}", displayName), "", guid)
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\Directory\shellex\PropertySheetHandlers\{0}", displayName), "", guid)
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\Directory\Background\shellex\PropertySheetHandlers\{0}", displayName), "", guid)
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\Drive\shellex\PropertySheetHandlers\{0}", displayName), "", guid)
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\Folder\shellex\PropertySheetHandlers\{0}", displayName), "", guid)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the KeyName subkey under each of the six handler keys that RegisterServer writes.
    ''' Each deletion has its own Try, so a missing key or a failed delete does not stop the rest.
    ''' </summary>
    Private Shared Sub RemoveKey(ByVal KeyName As String)
        'HKEY_CLASSES_ROOT\
        '(icon) 	*\shellex\PropertySheetHandlers - the key "*" is for files
        '(icon) 	AllFileSystemObjects\shellex\PropertySheetHandlers - for drives
        '(icon) 	Directory\shellex\PropertySheetHandlers - for folders
        '(icon) 	Directory\Background\shellex\PropertySheetHandlers
        '(icon) 	Drive\shellex\PropertySheetHandlers
        '(icon) 	Folder\shellex\PropertySheetHandlers

        Try
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("*\shellex\PropertySheetHandlers", True)
                key.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception
        End Try

        Try
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("AllFileSystemObjects\shellex\PropertySheetHandlers", True)
                key.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception
        End Try

        Try
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Directory\shellex\PropertySheetHandlers", True)
                key.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception
        End Try

        ' HKEY_CLASSES_ROOT\Directory\Background\shellex\PropertySheetHandlers
        Try
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Directory\Background\shellex\PropertySheetHandlers", True)
                key.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception
        End Try

        Try
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Drive\shellex\PropertySheetHandlers", True)
                key.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception
        End Try

        Try
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Folder\shellex\PropertySheetHandlers", True)
                key.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Like RegisterServer, this throws before touching the registry when either attribute is
    ''' missing.
    ''' </summary>
    <ComUnregisterFunction()>
    Private Shared Sub UnregisterServer(ByVal ClassKey As String)
        Dim displayName As String = Nothing
        Dim objs As Object() = GetType(PropertySheetExtension).GetCustomAttributes(GetType(System.ComponentModel.DisplayNameAttribute), False)
        If objs.Length = 1 Then
            displayName = (TryCast(objs(0), System.ComponentModel.DisplayNameAttribute)).DisplayName
        End If

        Dim guid As String = Nothing
        objs = GetType(PropertySheetExtension).GetCustomAttributes(GetType(GuidAttribute), False)
        If objs.Length = 1 Then
            guid = [String].Format("{{{0}}}", TryCast(objs(0), GuidAttribute).Value)
        End If

        If [String].IsNullOrEmpty(guid) OrElse [String].IsNullOrEmpty(displayName) Then
            Throw New System.Exception("Guid and DisplayName Attributes Must be set")
        End If
        Try
            ' Removes the GUID value from Approved; if the key or value is missing, the exception
            ' is swallowed and RemoveKey still runs.
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", True)
                key.DeleteValue(guid)
            End Using
        Catch ex As Exception
        End Try
        RemoveKey(displayName)
    End Sub


End Class
