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
    ''' An item of the share menu: opens the site's share page for the app's page
    ''' (ShareContextMenuStrip.Tag).
    ''' </summary>
    Private Function CreateShareItem(ByVal Share As Tuple(Of String, String, Bitmap)) As ToolStripItem
        Return New ToolStripMenuItem(Share.Item1, Share.Item3, Sub(sender, e) Process.Start(GetShareUrl(Share, CType(ShareContextMenuStrip.Tag, App))))
    End Function

    ''' <summary>
    ''' The share address of the app's page, https://apps.vendor.example/EnglishName/, as the shell
    ''' extension shares a link: the page and the app's name URL-encoded into the format.
    ''' </summary>
    Private Shared Function GetShareUrl(ByVal Share As Tuple(Of String, String, Bitmap), ByVal App As App) As String
        Dim URL As String = String.Format("https://apps.vendor.example/{0}/", HttpUtility2.PathEncode(App.EnglishName))
        Return String.Format(Share.Item2, System.Web.HttpUtility.UrlEncode(URL), System.Web.HttpUtility.UrlEncode(App.Name))
    End Function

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
