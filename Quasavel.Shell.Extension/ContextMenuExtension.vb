' Adds a submenu to the Windows Explorer context menu for items on drives the program recognizes,
' and carries out the chosen commands. The shell passes the selection, which the code reads as
' Paths through the base class. The shell then calls QueryContextMenu to insert the items,
' GetCommandString for help text and InvokeCommand when an item is clicked. Each item is
' identified by its ContextMenuItem offset from idCmdFirst. Initialize draws the menu icons once
' per instance into 16x16 bitmaps, QueryContextMenu turns them into GDI handles and Finalize frees
' them. The shared registration methods write and remove the registry keys that make the shell
' load this class for files, folders, drives and folder backgrounds.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Configuration
Imports System.Drawing.Design
Imports System.Runtime.InteropServices

Imports Quasavel.Win32
Imports Quasavel.Win32.GDI32
Imports Quasavel.Win32.User32
Imports Quasavel.Win32.Shell32
Imports Quasavel.Web
Imports LiveResources = Quasavel.Shell.Extension.My.Resources
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' The Guid is the class id the shell creates, and DisplayName is the handler key name.
''' RegisterServer and UnregisterServer read both through reflection and throw if either is absent.
''' </summary>
<ComVisible(True)>
<Guid("34D8103C-0551-440a-85FF-DEFD0B43F43A")>
<DisplayName("Quasavel Shell Context Menu Extention")>
Public Class ContextMenuExtension
    Inherits ShellExtInit
    Implements IContextMenu

    ''' <summary>
    ''' The three 24bpp bitmaps have no alpha channel, so Initialize fills each with the menu
    ''' background colour before drawing its image; transparent pixels of the source then blend with
    ''' the menu.
    ''' </summary>
    Private ReadOnly QuasavelBmp As New Bitmap(16, 16, Imaging.PixelFormat.Format24bppRgb)
    ''' <summary>
    ''' The shared images are loaded once per process and drawn by every instance, which is why
    ''' Initialize locks each one while drawing from it.
    ''' </summary>
    Private Shared ReadOnly _Quasavel16Image As Object
    Private ReadOnly CheckBmp As New Bitmap(16, 16, Imaging.PixelFormat.Format24bppRgb)
    Private Shared ReadOnly _EnableImage As Object = LiveResources.Resources.Enable
    Private ReadOnly SettingBmp As New Bitmap(16, 16, Imaging.PixelFormat.Format24bppRgb)
    Private Shared ReadOnly _Settings16Image As Object = LiveResources.Resources.settings_16
    Private ReadOnly AdjustedVirtualDisk As Boolean
    ''' <summary>
    ''' Shared across all instances. QueryContextMenu compares each parent menu handle with it, so
    ''' when several instances are asked to fill the same menu, only the first adds the submenu.
    ''' </summary>
    Private Shared _LastHMenu As IntPtr
    ''' <summary>
    ''' The HBITMAPs that QueryContextMenu gave its menus. A menu does not own its bitmaps, so they
    ''' are deleted when this instance is finalized, once the shell has released it.
    ''' </summary>
    Private ReadOnly _HBitmaps As New List(Of IntPtr)


    ''' <summary>
    ''' Writes the help text for a command as UTF-16 into the shell's buffer of cchMax characters.
    ''' When the VERBW bit is not set in uflags, nothing is written.
    ''' </summary>
    Sub GetCommandString(idcmd As UInteger, uflags As GCS, reserved As UInteger, commandstring As IntPtr, cchMax As Integer) Implements IContextMenu.GetCommandString
        Try
            If (uflags And GCS.VERBW) > 0 Then '// unicode string
                Dim Tips As String
                ' idcmd arrives as an offset, so it is matched directly against ContextMenuItem
                ' values; an unknown offset yields an empty tip.
                Select Case idcmd
                    Case ContextMenuItem.BrowseItem
                        Tips = LiveResources.ShellExtension.ContextMenuBrowseTip
                    Case ContextMenuItem.CopyURLItem
                        Tips = LiveResources.ShellExtension.ContextMenuCopyURLTip
                    Case ContextMenuItem.RemoveSharingItem
                        Tips = LiveResources.ShellExtension.ContextMenuRemoveSharingTip
                    Case ContextMenuItem.SharingToPlurkItem
                        Tips = LiveResources.ShellExtension.ContextMenuSharingToPlurkTip
                    Case ContextMenuItem.SharingToFacebookItem
                        Tips = LiveResources.ShellExtension.ContextMenuSharingToFacebookTip
                    Case ContextMenuItem.SharingToQuasavelItem
                        Tips = LiveResources.ShellExtension.ContextMenuSharingToQuasavelTip
                    Case ContextMenuItem.AdjustDiskSizeItem
                        Tips = LiveResources.ShellExtension.ContextMenuAdjustDiskSizeTip
                    Case ContextMenuItem.DevelopModeItem
                        Tips = LiveResources.ShellExtension.ContextMenuDevelopModeTip
                    Case ContextMenuItem.SettingItem
                        Tips = LiveResources.ShellExtension.ContextMenuOptionsTip
                    Case Else
                        Tips = String.Empty
                End Select
                ' The buffer spans the full cchMax characters, starts zero-filled and is copied
                ' whole, so the bytes after the text act as the terminator. With cchMax = 5 the
                ' buffer is 10 bytes; a 4-character tip fills 8 bytes and leaves 2 zero bytes. A
                ' tip longer than cchMax makes GetBytes throw, and the catch below leaves the
                ' shell's buffer untouched.
                Dim bytes((cchMax * 2) - 1) As Byte
                System.Text.Encoding.Unicode.GetBytes(Tips, 0, Tips.Length, bytes, 0)
                Marshal.Copy(bytes, 0, commandstring, bytes.Length)
            End If
        Catch ex As Exception ' keep fingers crossed for next time
        End Try
    End Sub

    ''' <summary>
    ''' Runs the command picked from the menu. lpVerb is compared against ContextMenuItem offsets,
    ''' the same offsets QueryContextMenu added to idCmdFirst.
    ''' </summary>
    Sub InvokeCommand(pici As IntPtr) Implements IContextMenu.InvokeCommand
        Try
            Dim ici As CMINVOKECOMMANDINFO = DirectCast(Marshal.PtrToStructure(pici, GetType(CMINVOKECOMMANDINFO)), CMINVOKECOMMANDINFO)

            Select Case ici.lpVerb
                ' The offsets from BrowseItem through SharingToQuasavelItem are the sharing
                ' commands, and each of them depends on how the selected Paths are currently
                ' shared.
                Case ContextMenuItem.BrowseItem To ContextMenuItem.SharingToQuasavelItem
                    If ici.lpVerb < ContextMenuItem.BrowseItem OrElse ici.lpVerb > ContextMenuItem.SharingToQuasavelItem Then
                        If Paths.Length > 0 Then Process.Start(Paths(0))
                    Else
                        ' Adding a sharing needs the channel. Without it, the main program is
                        ' started from "User Interface\<product name>.exe" under the install path,
                        ' and the command ends whether or not that start succeeded.
                        If ici.lpVerb = ContextMenuItem.SharingToQuasavelItem Then '//Add New Sharing
                            If Not ChannelHelper.IsInitialized Then
                                Try
                                    Process.Start(String.Format("{0}User Interface\{1}.exe", Environment.RegistryInfo(Environment.RegistryInfoType.InstallPath), Environment.SystemInfo(Environment.SystemInfoType.ProductName)))
                                Catch ex As Exception
                                    MsgBox(LiveResources.ShellExtension.CantInitMachine, vbInformation)
                                End Try
                                Return
                            End If
                            Using NewSharingDialog As New FrmNewSharing(Paths)
                                NewSharingDialog.ShowDialog()
                            End Using
                            Return
                        End If
                        ' Zero matches means the item is no longer shared. One match is acted
                        ' on directly. Several matches make the user pick one, or pick the
                        ' sharings to remove.
                        Dim Infos As ChannelHelper.RemovableSharingPathInfo() = ChannelHelper.SharingList(Paths)
                        If Infos.Length = 0 Then
                            MsgBox(LiveResources.ShellExtension.RemovedSharing, vbInformation)
                        ElseIf Infos.Length = 1 Then
                            ' The address is built from the sharing's user name and share path
                            ' under a fixed host with a "/Live/" segment. It is then path-encoded
                            ' so that spaces and other characters in the share path survive in a
                            ' URL.
                            Dim URL As String = HttpUtility2.PathEncode(String.Format("https://www.filesharing.example/{0}/Live/{1}", Infos(0).UserName, Infos(0).SharePath))
                            Select Case ici.lpVerb
                                Case ContextMenuItem.BrowseItem
                                    Process.Start(URL)
                                Case ContextMenuItem.CopyURLItem
                                    My.Computer.Clipboard.Clear()
                                    My.Computer.Clipboard.SetText(URL)
                                Case ContextMenuItem.RemoveSharingItem
                                    ' Only sharings flagged Removable can be taken down here; for
                                    ' the others the user gets an explanation instead of a
                                    ' confirmation.
                                    If Infos(0).Removable Then
                                        If MsgBox(LiveResources.ShellExtension.ConfirmRemoveSharing, vbQuestion + vbYesNo) = vbYes Then
                                            ChannelHelper.RemoveSharing(Infos(0).Path, Infos(0).UserName, Infos(0).Space)
                                        End If
                                    Else
                                        MsgBox(LiveResources.ShellExtension.CantRemovePhysicalSharing, vbInformation)
                                    End If
                                Case ContextMenuItem.SharingToPlurkItem
                                    ' Both social posts send the sharing URL with
                                    ' "?Action=Sharing" appended, URL-encoded as one query value.
                                    ' The Plurk post also adds the file name without its extension
                                    ' in parentheses, so a shared "report.pdf" appears as
                                    ' "(report)".
                                    Process.Start(String.Format("http://www.plurk.com/m?content={0}+({1})&qualifier=shares", System.Web.HttpUtility.UrlEncode(String.Format("{0}?Action=Sharing", URL)), System.Web.HttpUtility.UrlEncode(Path.GetFileNameWithoutExtension(Infos(0).Path))))
                                Case ContextMenuItem.SharingToFacebookItem
                                    Process.Start(String.Format("https://www.facebook.com/share.php?src=bm&u={0}&v=3", System.Web.HttpUtility.UrlEncode(String.Format("{0}?Action=Sharing", URL))))
                            End Select
                        Else
                            Select Case ici.lpVerb
                                Case ContextMenuItem.BrowseItem, ContextMenuItem.CopyURLItem, ContextMenuItem.SharingToPlurkItem, ContextMenuItem.SharingToFacebookItem
                                    ' The selector lists one "/user/Live/share" path per sharing.
                                    ' The chosen path is appended to the host and encoded, which
                                    ' gives the same address form as the single-sharing case,
                                    ' though here the posts carry no "?Action=Sharing" suffix.
                                    Using PathSelector As New FrmPathSelector(Infos.Select(Function(Info As ChannelHelper.RemovableSharingPathInfo) String.Format("/{0}/Live/{1}", Info.UserName, Info.SharePath)).ToArray)
                                        If PathSelector.ShowDialog = Windows.Forms.DialogResult.OK Then
                                            Dim URL As String = String.Format("https://www.filesharing.example{0}", HttpUtility2.PathEncode(PathSelector.SelectedPath))
                                            Select Case ici.lpVerb
                                                Case ContextMenuItem.BrowseItem
                                                    Process.Start(URL)
                                                Case ContextMenuItem.CopyURLItem
                                                    My.Computer.Clipboard.Clear()
                                                    My.Computer.Clipboard.SetText(URL)
                                                Case ContextMenuItem.SharingToPlurkItem
                                                    Process.Start(String.Format("http://www.plurk.com/m?content={0}&qualifier=shares", System.Web.HttpUtility.UrlEncode(URL)))
                                                Case ContextMenuItem.SharingToFacebookItem
                                                    Process.Start(String.Format("http://www.facebook.com/share.php?src=bm&u={0}&v=3", System.Web.HttpUtility.UrlEncode(URL)))
                                            End Select
                                        End If
                                    End Using
                                ' When several sharings match, removal hands all of them to
                                ' FrmRemoveSharing for the user to choose; no confirmation box is
                                ' shown at this level.
                                Case ContextMenuItem.RemoveSharingItem
                                    Using Remover As New FrmRemoveSharing(Infos)
                                        Remover.ShowDialog()
                                    End Using
                            End Select
                        End If
                    End If
                Case ContextMenuItem.AdjustDiskSizeItem
                    ' Passes the inverse of AdjustedVirtualDisk to
                    ' ChannelHelper.AdjustVirtualDiskSize.
                    ChannelHelper.AdjustVirtualDiskSize(Not AdjustedVirtualDisk)
                Case ContextMenuItem.DevelopModeItem
                    ' Develop mode is read from a "$Test" folder at the root of the first selected
                    ' item's drive. If the folder is present the command switches develop mode
                    ' off, and if it is absent the command switches it on. For "D:\Docs\a.txt" the
                    ' folder tested is "D:\$Test".
                    If Paths.Length > 0 Then
                        If Directory.Exists(String.Format("{0}$Test", Path.GetPathRoot(Paths(0)))) Then
                            ChannelHelper.DisableVirtualDiskDevelopMode()
                        Else
                            ChannelHelper.EnableVirtualDiskDevelopMode()
                        End If
                    End If
                Case ContextMenuItem.SettingItem
                    Try
                        ' Starts the same program as the sharing command, this time with the
                        ' argument "Setting". A failure to start is reported to the user rather
                        ' than thrown back to the shell.
                        Process.Start(String.Format("{0}User Interface\{1}.exe", Environment.RegistryInfo(Environment.RegistryInfoType.InstallPath), Environment.SystemInfo(Environment.SystemInfoType.ProductName)), "Setting")
                    Catch ex As Exception
                        MsgBox(LiveResources.ShellExtension.CantInitMachine, vbInformation)
                    End Try
            End Select
        Catch ex As Exception
            ' Any other failure is shown to the user as the full exception text, so no exception
            ' escapes this method.
            MsgBox(ex.ToString, vbInformation)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a separator, a popup item with the program icon and a submenu, and a closing separator
    ''' at position iMenu. This happens only when the first selected item's drive is fixed and
    ''' passes IsQuasavelDrive. A zero return tells the shell that nothing was added.
    ''' </summary>
    Function QueryContextMenu(parentMenu As HMenu, iMenu As UInteger, idCmdFirst As UInteger, idCmdLast As UInteger, uFlags As CMF) As Integer Implements IContextMenu.QueryContextMenu
        Try
            ' DEFAULTONLY means the shell wants only the default verb, so no items are added. An
            ' empty selection, or a menu already filled by another instance, also adds nothing.
            If (uFlags And CMF.DEFAULTONLY) > 0 OrElse Paths.Length = 0 OrElse _LastHMenu = parentMenu.handle Then Return 0
            _LastHMenu = parentMenu.handle
            ' Paths(0)(0) is the first character of the first path, the drive letter, so the whole
            ' selection is judged by its first item's drive.
            Dim Info As DriveInfo = My.Computer.FileSystem.GetDriveInfo(Paths(0)(0))
            Select Case Info.DriveType
                Case IO.DriveType.Fixed
                    ' The menu is added only for fixed drives that pass IsQuasavelDrive. Other
                    ' drive types fall through and add nothing.
                    If Info.IsQuasavelDrive Then
                        ' GetHbitmap makes a new GDI bitmap on every call, so each query that
                        ' reaches this point adds three handles to _HBitmaps.
                        Dim QuasavelHBitmap As Object = QuasavelBmp.GetHbitmap
                        Dim CheckHBitmap As Object = CheckBmp.GetHbitmap
                        Dim SettingHBitmap As Object = SettingBmp.GetHbitmap
                        _HBitmaps.AddRange(New IntPtr() {QuasavelHBitmap, CheckHBitmap, SettingHBitmap})

                        Dim hSubMenu As HMenu = CreatePopupMenu()

                        ' The inserted items sit at iMenu, iMenu + 1 and iMenu + 2, so the submenu
                        ' lies between two separators at the position the shell offered.
                        User32.InsertMenu(parentMenu, iMenu, MF.SEPARATOR Or MF.BYPOSITION, New IntPtr(idCmdFirst), Nothing)

                        Dim DevelopModeItemInfo As New MENUITEMINFO
                        DevelopModeItemInfo.cbSize = CUInt(Marshal.SizeOf(DevelopModeItemInfo))
                        DevelopModeItemInfo.fMask = MIIM.TYPE Or MIIM.CHECKMARKS Or MIIM.ID Or MIIM.STATE
                        ' Each command id is idCmdFirst plus the ContextMenuItem offset, which
                        ' lets GetCommandString and InvokeCommand match the offsets directly.
                        DevelopModeItemInfo.wID = idCmdFirst + ContextMenuItem.DevelopModeItem
                        DevelopModeItemInfo.fType = 0
                        DevelopModeItemInfo.dwTypeData = LiveResources.ShellExtension.ContextMenuDevelopMode
                        ' The item is checked when the drive root has a "$Test" folder, the same
                        ' test InvokeCommand uses to decide which way to switch. Info.Name is the
                        ' root, such as "D:\".
                        DevelopModeItemInfo.fState = 0 Or If(Directory.Exists(String.Format("{0}$Test", Info.Name)), MFS.CHECKED, 0)
                        ' Only hbmpChecked is given a bitmap, so the check image appears when
                        ' develop mode is on and the item shows no image when it is off.
                        DevelopModeItemInfo.hbmpChecked = If(CheckHBitmap Is Nothing, IntPtr.Zero, CheckHBitmap)
                        DevelopModeItemInfo.hbmpUnchecked = IntPtr.Zero
                        User32.InsertMenuItem(hSubMenu, 1, MF.BYPOSITION, DevelopModeItemInfo)

                        Dim SettingItemInfo As New MENUITEMINFO
                        SettingItemInfo.cbSize = CUInt(Marshal.SizeOf(SettingItemInfo))
                        SettingItemInfo.fMask = MIIM.TYPE Or MIIM.CHECKMARKS Or MIIM.ID Or MIIM.STATE
                        SettingItemInfo.wID = idCmdFirst + ContextMenuItem.SettingItem
                        SettingItemInfo.fType = 0
                        SettingItemInfo.dwTypeData = LiveResources.ShellExtension.ContextMenuOptions
                        SettingItemInfo.fState = 0
                        ' Using the same handle for both states makes the settings icon appear
                        ' whatever the item's state.
                        SettingItemInfo.hbmpChecked = If(SettingHBitmap Is Nothing, IntPtr.Zero, SettingHBitmap)
                        SettingItemInfo.hbmpUnchecked = If(SettingHBitmap Is Nothing, IntPtr.Zero, SettingHBitmap)
                        User32.InsertMenuItem(hSubMenu, 2, MF.BYPOSITION, SettingItemInfo)

                        Dim mii = New MENUITEMINFO()
                        mii.cbSize = CUInt(Marshal.SizeOf(mii))
                        ' The popup item has no MIIM.ID, so it carries no command id of its own;
                        ' selecting it only opens hSubMenu.
                        mii.fMask = MIIM.TYPE Or MIIM.CHECKMARKS Or MIIM.SUBMENU Or MIIM.STATE
                        mii.fType = 0
                        mii.dwTypeData = LiveResources.ShellExtension.ContextMenuLiveMenu
                        mii.fState = 0
                        mii.hbmpChecked = If(QuasavelHBitmap Is Nothing, IntPtr.Zero, QuasavelHBitmap)
                        mii.hbmpUnchecked = If(QuasavelHBitmap Is Nothing, IntPtr.Zero, QuasavelHBitmap)
                        mii.hSubMenu = hSubMenu
                        User32.InsertMenuItem(parentMenu, iMenu + 1, MF.BYPOSITION, mii)

                        User32.InsertMenu(parentMenu, iMenu + 2, MF.SEPARATOR Or MF.BYPOSITION, New IntPtr(idCmdFirst), Nothing)

                        Return 10
                    Else
                        Return 0
                    End If
            End Select
        Catch ex As Exception
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Called during COM registration. A failure is thrown on, so RegAsm reports it.
    ''' </summary>
    <ComRegisterFunction()>
    Private Shared Sub RegisterServer(ClassKey As String)
        Try
            Dim KeyName As String = Nothing, shellExKeyGuid As String
            ' Reads the DisplayName and Guid attributes of this class. The guid is wrapped in
            ' braces to give the registry form of the class id.
            Dim vAttributes As Object() = GetType(ContextMenuExtension).GetCustomAttributes(GetType(DisplayNameAttribute), False)
            If vAttributes.Length = 1 Then
                KeyName = DirectCast(vAttributes(0), DisplayNameAttribute).DisplayName
            End If
            shellExKeyGuid = Nothing
            vAttributes = GetType(ContextMenuExtension).GetCustomAttributes(GetType(GuidAttribute), False)
            If vAttributes.Length = 1 Then
                shellExKeyGuid = String.Format("{{{0}}}",
                    DirectCast(vAttributes(0), GuidAttribute).Value)
            End If

            If String.IsNullOrEmpty(shellExKeyGuid) OrElse String.IsNullOrEmpty(KeyName) Then
                Throw New Exception("Guid and DisplayName Attributes Must be set")
            End If

            Try
                ' Any handler key named "Quasavel Shell Remove Sharing Extention" is removed first
                ' from every class that RemoveKey covers. A failure during that removal does not
                ' stop registration.
                If My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\*\shellex\ContextMenuHandlers\Quasavel Shell Remove Sharing Extention", "", Nothing) IsNot Nothing Then
                    RemoveKey("Quasavel Shell Remove Sharing Extention")
                End If
            Catch ex As Exception
            End Try

            ' Lists the class id under the Approved key, with the display name as its value;
            ' Explorer may refuse extensions missing from this list when its approval policy is
            ' on.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", shellExKeyGuid, KeyName)

            ' Each class key gets a handler subkey named after DisplayName whose default value is
            ' the braced guid. The six keys cover all files, all file-system objects, folders,
            ' folder backgrounds, drives and shell folders.
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\*\shellex\ContextMenuHandlers\{0}", KeyName), "", shellExKeyGuid)
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\AllFileSystemObjects\shellex\ContextMenuHandlers\{0}", KeyName), "", shellExKeyGuid)
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\Directory\shellex\ContextMenuHandlers\{0}", KeyName), "", shellExKeyGuid)
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\Directory\Background\shellex\ContextMenuHandlers\{0}", KeyName), "", shellExKeyGuid)
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\Drive\shellex\ContextMenuHandlers\{0}", KeyName), "", shellExKeyGuid)
            My.Computer.Registry.SetValue(String.Format("HKEY_CLASSES_ROOT\Folder\shellex\ContextMenuHandlers\{0}", KeyName), "", shellExKeyGuid)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the handler subkey KeyName under each of the six classes that RegisterServer writes.
    ''' Each deletion has its own Try because OpenSubKey returns Nothing for a missing class key and
    ''' DeleteSubKey throws for a missing subkey. Either failure is dropped, so the remaining
    ''' classes are still cleaned.
    ''' </summary>
    Private Shared Sub RemoveKey(KeyName As String)
        Try
            Using swKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("*\shellex\ContextMenuHandlers", True)
                swKey.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception

        End Try

        Try
            Using swKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("AllFileSystemObjects\shellex\ContextMenuHandlers", True)
                swKey.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception

        End Try

        Try
            Using swKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Directory\shellex\ContextMenuHandlers", True)
                swKey.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception

        End Try

        Try
            Using swKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Directory\Background\shellex\ContextMenuHandlers", True)
                swKey.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception

        End Try

        Try
            Using swKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Drive\shellex\ContextMenuHandlers", True)
                swKey.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception

        End Try

        Try
            Using swKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Folder\shellex\ContextMenuHandlers", True)
                swKey.DeleteSubKey(KeyName)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    <ComUnregisterFunction()>
    Private Shared Sub UnregisterServer(ClassKey As String)
        ' Builds the same key name and braced guid as RegisterServer. The check below throws
        ' outside any Try, so a class without the attributes fails unregistration before anything
        ' is deleted.
        Dim KeyName As String = Nothing, shellExKeyGuid As String
        Dim vAttributes As Object() = GetType(ContextMenuExtension).GetCustomAttributes(GetType(DisplayNameAttribute), False)
        If vAttributes.Length = 1 Then
            KeyName = DirectCast(vAttributes(0), DisplayNameAttribute).DisplayName
        End If
        shellExKeyGuid = Nothing
        vAttributes = GetType(ContextMenuExtension).GetCustomAttributes(GetType(GuidAttribute), False)
        If vAttributes.Length = 1 Then
            shellExKeyGuid = String.Format("{{{0}}}",
                DirectCast(vAttributes(0), GuidAttribute).Value)
        End If

        If String.IsNullOrEmpty(shellExKeyGuid) OrElse String.IsNullOrEmpty(KeyName) Then
            Throw New Exception("Guid and DisplayName Attributes Must be set")
        End If

        Try
            ' The Approved value is removed first. If the key or the value is missing, the failure
            ' is ignored and the handler keys are still removed.
            Using swKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", True)
                swKey.DeleteValue(shellExKeyGuid)
            End Using
        Catch ex As Exception
        End Try

        RemoveKey(KeyName)
    End Sub

    ''' <summary>
    ''' The icon sits one folder above the assembly's folder. An assembly in
    ''' "C:\App\Shell\x.dll" reads "C:\App\Quasavel.ico". If the file is missing, the type
    ''' initializer fails and the class cannot be created.
    ''' </summary>
    Shared Sub New()
        Using icon As New Icon(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)), "Quasavel.ico"))
            _Quasavel16Image = icon.ToBitmap(16)
        End Using
    End Sub

    ''' <summary>
    ''' Prepares this instance's three menu bitmaps by filling each with the system menu colour and
    ''' scaling the matching shared image onto it at 16x16. Each shared image is locked while drawn
    ''' because a GDI+ image cannot be used from several threads at once, and other instances draw
    ''' from the same objects.
    ''' </summary>
    Protected Overrides Sub Initialize()
        Using g As Graphics = Graphics.FromImage(QuasavelBmp)
            g.Clear(SystemColors.Menu)
            SyncLock _Quasavel16Image
                g.DrawImage(_Quasavel16Image, 0, 0, 16, 16)
            End SyncLock
        End Using

        Using g As Graphics = Graphics.FromImage(CheckBmp)
            g.Clear(SystemColors.Menu)
            SyncLock _EnableImage
                g.DrawImage(_EnableImage, 0, 0, 16, 16)
            End SyncLock
        End Using

        Using g As Graphics = Graphics.FromImage(SettingBmp)
            g.Clear(SystemColors.Menu)
            SyncLock _Settings16Image
                g.DrawImage(_Settings16Image, 0, 0, 16, 16)
            End SyncLock
        End Using
    End Sub

    ''' <summary>
    ''' Deletes every HBITMAP that QueryContextMenu handed out on this instance, however many
    ''' queries there were, then lets the base class finalize.
    ''' </summary>
    Protected Overrides Sub Finalize()
        For Each HBitmap As IntPtr In _HBitmaps
            GDI32.DeleteObject(HBitmap)
        Next
        MyBase.Finalize()
    End Sub

End Class
