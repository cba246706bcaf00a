Imports Quasavel.IPCCore
Imports Quasavel.Web
Imports Quasavel.Win32

Partial Public Class FrmAppList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The folder the shortcut of an app without shortcuts of its own is written to.
    ''' </summary>
    Private ReadOnly SaveShortcutDialog As New FolderBrowserDialog

#Region "Menus"

    ''' <summary>
    ''' Opens the app's menu at the pointer when it is on the app's tile, else on the tile itself (the
    ''' menu key). Delete is offered only for a category of the user's own in the Customize view.
    ''' </summary>
    Private Sub ShowAppContextMenu(ByVal App As App, ByVal ClassificationIndex As Integer)
        Dim rectApp As Rectangle = GetAppPosition(App, ClassificationIndex)
        Dim pt As Point = PointToClient(MousePosition)
        If Not rectApp.Contains(pt) Then pt = New Point(rectApp.X + 5, rectApp.Bottom - 25)
        InfoCollectionStripMenuItem.Visible = ShowType = ShowTypes.All
        InfoClassificationStripMenuItem.Visible = ShowType = ShowTypes.Customize
        InfoBuyStripMenuItem.Visible = False
        InfoLanguagesStripMenuItem.Visible = False
        CommandDeleteStripMenuItem.Visible = ShowType = ShowTypes.Customize AndAlso TypeOf _ClassificationList(ClassificationIndex) Is CustomizeCategory
        ' Set Associations is offered for an app that opens some file type.
        Dim Actions As Channel.AppOpenActionsWithExtensions = Channel.GetChannel().OnGetAppOpenActionsWithExtensions(Process.GetCurrentProcess().Id, App.EnglishName, Globalization.CultureInfo.CurrentUICulture.LCID)
        InfoSetAssociationsStripMenuItem.Visible = Actions IsNot Nothing AndAlso Actions.OpenWithAppWithExtensions.Any(Function(OpenApp) OpenApp.Extensions.Any(Function(Ext) Ext <> "*"))
        AppContextMenuStrip.Tag = App
        AppContextMenuStrip.Show(PointToScreen(pt))
    End Sub

    ''' <summary>
    ''' An item of the run menu: starts the app (ExecuteContextMenuStrip.Tag) by this shortcut.
    ''' </summary>
    Private Function CreateShortCutItem(ByVal Shortcut As Quasavel.IPCCore.Channel.AppList.Shortcut) As ToolStripItem
        Return New ToolStripMenuItem(Shortcut.Name, Nothing, Sub(sender, e) RunApp(CType(ExecuteContextMenuStrip.Tag, App), Shortcut, False))
    End Function

    ''' <summary>
    ''' An item of the shortcut menu: offers the locations for this shortcut of the app
    ''' (ShortCutContextMenuStrip.Tag).
    ''' </summary>
    Private Function CreateShortcutMenuItem(ByVal Shortcut As Quasavel.IPCCore.Channel.AppList.Shortcut) As ToolStripItem
        Return New ToolStripMenuItem(Shortcut.Name, Nothing, Sub(sender, e) CreateShortCut(CType(ShortCutContextMenuStrip.Tag, App), Shortcut))
    End Function

    ''' <summary>
    ''' An item of the share menu: opens the site's share page held in its Tag, set as the menu opens.
    ''' </summary>
    Private Function CreateShareItem(ByVal Share As Tuple(Of String, String, Bitmap)) As ToolStripItem
        Return New ToolStripMenuItem(Share.Item1, Share.Item3, Sub(sender, e) Process.Start(CStr(CType(sender, ToolStripItem).Tag))) With {.Name = Share.Item1}
    End Function

    ''' <summary>
    ''' Each share item's address for the app's page, https://apps.vendor.example/EnglishName/ of the
    ''' app in ShareContextMenuStrip.Tag, as the shell extension shares a link: the page and the app's
    ''' name URL-encoded into the item's format of _ShareList.
    ''' </summary>
    Private Sub ShareContextMenuStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ShareContextMenuStrip.Opening
        Dim App = CType(ShareContextMenuStrip.Tag, App)
        Dim URL As String = String.Format("https://apps.vendor.example/{0}/", HttpUtility2.PathEncode(App.EnglishName))
        For i = 0 To _ShareList.Length - 1
            ShareContextMenuStrip.Items(i).Tag = String.Format(_ShareList(i).Item2, Uri.EscapeDataString(URL), Uri.EscapeDataString(App.Name))
        Next
    End Sub

#End Region

#Region "App menu"

    Private Sub InfoExecuteStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles InfoExecuteStripMenuItem.Click
        Dim App = CType(AppContextMenuStrip.Tag, App)
        Dim r As Rectangle = GetAppPosition(App, _ActiveClassificationIndex)
        RunApp(App, PointToScreen(New Point(r.X + 5, r.Bottom - 25)))
    End Sub

    ''' <summary>
    ''' Runs the app's only shortcut, else its default program, elevated.
    ''' </summary>
    Private Sub InfoRunAsExecuteStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles InfoRunAsExecuteStripMenuItem.Click
        Dim App = CType(AppContextMenuStrip.Tag, App)
        If App.Shortcuts.Length = 1 Then
            RunApp(App, App.Shortcuts(0), True)
        Else
            RunApp(App, True)
        End If
    End Sub

    Private Sub InfoShortcutStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles InfoShortcutStripMenuItem.Click
        CommandShortcutButtonClick(e)
    End Sub

    Private Sub InfoShareStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles InfoShareStripMenuItem.Click
        CommandShareButtonClick(e)
    End Sub

    Private Sub InfoCollectionStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles InfoCollectionStripMenuItem.Click, InfoClassificationStripMenuItem.Click
        CommandCollectionButtonClick(e)
    End Sub

    Private Sub InfoSetAssociationsStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles InfoSetAssociationsStripMenuItem.Click
        Using frmAssociations As New FrmSetAssociations(CType(AppContextMenuStrip.Tag, App).EnglishName)
            If frmAssociations.ExtensionsCount > 0 Then frmAssociations.ShowDialog(Me)
        End Using
    End Sub

    Private Sub CommandDeleteStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CommandDeleteStripMenuItem.Click
        CommandDeleteButtonClick(e)
    End Sub

#End Region

#Region "Shortcut locations"

    Private Shared ReadOnly Property QuickLaunchFolder As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Internet Explorer", "Quick Launch")
        End Get
    End Property

    Private Sub DesktopToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DesktopToolStripMenuItem.Click
        CreateShortCutIn(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
    End Sub

    ''' <summary>
    ''' The user's Programs folder of the Start menu.
    ''' </summary>
    Private Sub StartMenuToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StartMenuToolStripMenuItem.Click
        CreateShortCutIn(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Windows", "Start Menu", "Programs"))
    End Sub

    Private Sub QuickLaunchToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles QuickLaunchToolStripMenuItem.Click
        CreateShortCutIn(QuickLaunchFolder)
    End Sub

    ''' <summary>
    ''' The taskbar shows the shortcuts of its pinned folder.
    ''' </summary>
    Private Sub PinToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PinToolStripMenuItem.Click
        CreateShortCutIn(IO.Path.Combine(QuickLaunchFolder, "User Pinned", "TaskBar"))
    End Sub

    Private Sub BrowseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseToolStripMenuItem.Click
        If SaveShortcutDialog.ShowDialog() = DialogResult.OK Then CreateShortCutIn(SaveShortcutDialog.SelectedPath)
    End Sub

    ''' <summary>
    ''' Writes Folder\ShortcutName.lnk for the app and shortcut in ShortCutLocationContextMenuStrip.Tag;
    ''' like CreateShortCut(App), an existing file is replaced only when the user agrees.
    ''' </summary>
    Private Sub CreateShortCutIn(ByVal Folder As String)
        Dim Target = CType(ShortCutLocationContextMenuStrip.Tag, Tuple(Of App, Channel.AppList.Shortcut))
        IO.Directory.CreateDirectory(Folder)
        Dim shortcutPath As String = IO.Path.Combine(Folder, Target.Item2.Name & ".lnk")
        If IO.File.Exists(shortcutPath) Then
            If [Module].MsgBox(String.Format(My.Resources.UI.ShortcutExisted, IO.Path.GetFileName(shortcutPath)), MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
            IO.File.Delete(shortcutPath)
        End If
        Dim targetPath As String = String.Format("{0}:\$Apps\{1}{2}", _VirtualDiskLetter, Target.Item1.EnglishName, Target.Item2.Path)
        Helper.CreateShortCut(shortcutPath, targetPath, String.Empty, IO.Path.GetDirectoryName(targetPath), Nothing, 0)
    End Sub

#End Region

#Region "Setting menu"

    ''' <summary>
    ''' Loads the current view's list again.
    ''' </summary>
    Private Sub ReloadAppList()
        Select Case ShowType
            Case ShowTypes.Customize
                GetCustomizeAppList()
            Case ShowTypes.All
                GetSystemAppList()
        End Select
    End Sub

    ''' <summary>
    ''' The checked provider is the app list's current one; switching it needs the signed-in disk.
    ''' </summary>
    Private Sub SettingContextMenuStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SettingContextMenuStrip.Opening
        PersonalizeAppListProviderToolStripMenuItem.Enabled = IsLogin
        If Not IsLogin Then Exit Sub
        Dim ListType As Channel.AppListType = Channel.GetChannel().OnGetAppListType(Process.GetCurrentProcess().Id)
        NetworkProviderToolStripMenuItem.Checked = ListType = Channel.AppListType.ServerList
        LocalProviderToolStripMenuItem.Checked = ListType = Channel.AppListType.LocalList
    End Sub

    Private Sub NetworkProviderToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NetworkProviderToolStripMenuItem.Click
        SetAppListType(Channel.AppListType.ServerList)
    End Sub

    Private Sub LocalProviderToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LocalProviderToolStripMenuItem.Click
        SetAppListType(Channel.AppListType.LocalList)
    End Sub

    Private Sub SetAppListType(ByVal ListType As Channel.AppListType)
        Channel.GetChannel().OnSetAppListType(Process.GetCurrentProcess().Id, ListType)
        ReloadAppList()
    End Sub

    ''' <summary>
    ''' The account's categories in FrmAppListOrganizeCategories; their new order, names and icons go
    ''' to the service, and the list is loaded again to show them. Categories kept keep their flags.
    ''' </summary>
    Private Sub OrganizeCategoriesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OrganizeCategoriesToolStripMenuItem.Click
        If Not LoginVirtualDisk(True) Then Exit Sub
        Dim ipcChannel = Channel.GetChannel()
        Dim pid = Process.GetCurrentProcess().Id
        Dim OldCategories = ipcChannel.OnGetAppListCategories(pid).ToDictionary(Function(Category) Category.ID)
        Using frmOrganize As New FrmAppListOrganizeCategories With {.Categories = OldCategories.Values.Select(Function(Category) Tuple.Create(Category.ID, Category.Caption, Category.BackgroundImageFileName)).ToArray}
            If frmOrganize.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ipcChannel.OnUpdateAppListCategories(pid, Array.ConvertAll(frmOrganize.Categories, Function(Item)
                                                                                                   Dim Old As Channel.AppListCategory = Nothing
                                                                                                   Dim Category As New Channel.AppListCategory(Item.Item1, Item.Item2, Item.Item3)
                                                                                                   If OldCategories.TryGetValue(Item.Item1, Old) Then
                                                                                                       Category.IsActive = Old.IsActive
                                                                                                       Category.ListOpen = Old.ListOpen
                                                                                                   End If
                                                                                                   Return Category
                                                                                               End Function))
        End Using
        ReloadAppList()
    End Sub

    ''' <summary>
    ''' The options dialog, as LordaRel Setting opens it: it signs the virtual disk in with the chosen
    ''' provider, so the account and list are read again.
    ''' </summary>
    Private Sub OptionToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OptionToolStripMenuItem.Click
        Using frmOptions As New FrmSelectAppShortCutType()
            If frmOptions.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        End Using
        Dim ipcChannel = Channel.GetChannel()
        _LoginAccount = ipcChannel.OnGetVirtualDiskAccount(Process.GetCurrentProcess().Id)
        _VirtualDiskLetter = ipcChannel.OnGetVirtualDiskDriveLetter()
        ReloadAppList()
        Invalidate()
    End Sub

    ''' <summary>
    ''' The checked sort is the current one.
    ''' </summary>
    Private Sub SortContextMenuStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SortContextMenuStrip.Opening
        For i = 0 To SortContextMenuStrip.Items.Count - 1
            CType(SortContextMenuStrip.Items(i), ToolStripMenuItem).Checked = i = SortTypeIndex
        Next
    End Sub

#End Region

#Region "Header"

    ''' <summary>
    ''' The logo opens the app site's home page.
    ''' </summary>
    Private Sub LogoClick(ByVal e As EventArgs)
        Process.Start("https://apps.vendor.example/")
    End Sub

#End Region

End Class
