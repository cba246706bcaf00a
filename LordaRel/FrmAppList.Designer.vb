Imports Quasavel.Win32

Partial Public Class FrmAppList
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

#Region "Fields"

    Private _ShowType As ShowTypes = ShowTypes.Customize
    Private _SelectedApp As App
    Private _ActiveClassificationIndex As Integer = -1
    Private _MouseOnApp As App
    Private _MouseOnClassificationIndex As Integer = -1
    ''' <summary>
    ''' Set when the app of the info box may have changed; the mouse timer repaints the box.
    ''' </summary>
    Private _DrawInfoBox As Boolean
    Private _AppListScrollValue As Integer
    Private _ClassificationScrollValue As Integer
    Private _FirstClassificationIndex As Integer
    Private _TitlePosition As Rectangle
    ''' <summary>
    ''' The classification under the pointer in the classification list; -1 for none.
    ''' </summary>
    Private _MouseOnClassificationItem As Integer = -1
    ''' <summary>
    ''' How far the command buttons' icons and labels are moved up: 20 while the pointer is on the
    ''' command bar shows the labels.
    ''' </summary>
    Private _CommandBarTop As Integer
    Private _MouseDownPosition As Point
    ''' <summary>
    ''' The pointer's position at the previous move, read by the move handlers.
    ''' </summary>
    Private _LastMousePosition As Point
    Private Shared _WaitingAppRunningCount As Integer
    ''' <summary>
    ''' The share targets: name, address format ({0} the app's page, {1} its name, both
    ''' URL-encoded), icon.
    ''' </summary>
    Private ReadOnly _ShareList As Tuple(Of String, String, Bitmap)() = {
        Tuple.Create(Of String, String, Bitmap)("Plurk", "http://www.plurk.com/m?content={0}+({1})&qualifier=shares", Nothing),
        Tuple.Create(Of String, String, Bitmap)("Facebook", "https://www.facebook.com/share.php?src=bm&u={0}&v=3", Nothing)}
    ''' <summary>
    ''' The window's frame, drawn under the boxes; made anew for each size.
    ''' </summary>
    Private _Background As Bitmap
    Private _ProgressStep As Integer

#End Region

#Region "Images"

    Private ReadOnly ScrollUp As Bitmap = My.Resources.Resources.ScrollUp
    Private ReadOnly ScrollUpMouseOn As Bitmap = My.Resources.Resources.ScrollUpMouseOn
    Private ReadOnly ScrollUpMouseDown As Bitmap = My.Resources.Resources.ScrollUpMouseDown
    Private ReadOnly ScrollDown As Bitmap = My.Resources.Resources.ScrollDown
    Private ReadOnly ScrollDownMouseOn As Bitmap = My.Resources.Resources.ScrollDownMouseOn
    Private ReadOnly ScrollDownMouseDown As Bitmap = My.Resources.Resources.ScrollDownMouseDown
    Private ReadOnly ScrollBar As Bitmap = My.Resources.Resources.ScrollBar
    Private ReadOnly ScrollBarMouseOn As Bitmap = My.Resources.Resources.ScrollBarMouseOn
    Private ReadOnly ScrollBarMouseDown As Bitmap = My.Resources.Resources.ScrollBarMouseDown
    Private ReadOnly CommandDeleteButton As Bitmap = My.Resources.Resources.CommandDeleteButton
    Private ReadOnly CommandDeleteButtonMouseOn As Bitmap = My.Resources.Resources.CommandDeleteButtonMouseOn
    Private ReadOnly CommandDeleteButtonMouseDown As Bitmap = My.Resources.Resources.CommandDeleteButtonMouseDown
    Private ReadOnly CommandShareButton As Bitmap = My.Resources.Resources.CommandShareButton
    Private ReadOnly CommandShareButtonMouseOn As Bitmap = My.Resources.Resources.CommandShareButtonMouseOn
    Private ReadOnly CommandShareButtonMouseDown As Bitmap = My.Resources.Resources.CommandShareButtonMouseDown
    Private ReadOnly CommandShortcutButton As Bitmap = My.Resources.Resources.CommandShortcutButton
    Private ReadOnly CommandShortcutButtonMouseOn As Bitmap = My.Resources.Resources.CommandShortcutButtonMouseOn
    Private ReadOnly CommandShortcutButtonMouseDown As Bitmap = My.Resources.Resources.CommandShortcutButtonMouseDown
    Private ReadOnly CommandExecuteButton As Bitmap = My.Resources.Resources.CommandExecuteButton
    Private ReadOnly CommandExecuteButtonMouseOn As Bitmap = My.Resources.Resources.CommandExecuteButtonMouseOn
    Private ReadOnly CommandExecuteButtonMouseDown As Bitmap = My.Resources.Resources.CommandExecuteButtonMouseDown
    Private ReadOnly CommandCollectionButton As Bitmap = My.Resources.Resources.CommandCollectionButton
    Private ReadOnly CommandCollectionButtonMouseOn As Bitmap = My.Resources.Resources.CommandCollectionButtonMouseOn
    Private ReadOnly CommandCollectionButtonMouseDown As Bitmap = My.Resources.Resources.CommandCollectionButtonMouseDown
    Private ReadOnly MoreButton As Bitmap = My.Resources.Resources.MoreButton
    Private ReadOnly ShoppingMoreButton As Bitmap = My.Resources.Resources.ShoppingMoreButton
    Private ReadOnly MoreMouseOn As Bitmap = My.Resources.Resources.MoreMouseOn
    Private ReadOnly MoreMouseDown As Bitmap = My.Resources.Resources.MoreMouseDown
    Private ReadOnly LoginLargeButton As Bitmap = My.Resources.Resources.LoginLargeButton
    Private ReadOnly Logo As Bitmap = My.Resources.Resources.Logo
    Private ReadOnly Banner As Bitmap = My.Resources.Resources.Banner
    Private ReadOnly SearchIcon As Bitmap = My.Resources.Resources.DocFind

#End Region

    Public Sub New()
        _BoxList = New List(Of BoxPosition)
        RecentlyAppsCategory = New RecentlyCategory()
        AllAppsCategory = New AllAppCategory()
        InitializeComponent()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        Me.SetIcon()
        Text = My.Resources.UI.FrmAppListTitle
        InitBoxList()
        LayoutWindow()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
                _ProgressTimer.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        _MouseTimer = New System.Windows.Forms.Timer(components) With {.Interval = 100, .Enabled = True}
        _ProgressTimer = New System.Timers.Timer(100) With {.SynchronizingObject = Me}
        ToolTip = New System.Windows.Forms.ToolTip(components)
        GestureHelper = New GestureHelper(Me)

        SearchTextBox = New AlphaTextBox With {.BackColor = Color.White, .TabStop = False}
        Controls.Add(SearchTextBox)

        SortContextMenuStrip = New ContextMenuStrip(components)
        ShortCutContextMenuStrip = New ContextMenuStrip(components)
        ExecuteContextMenuStrip = New ContextMenuStrip(components)
        ShareContextMenuStrip = New ContextMenuStrip(components)

        OrganizeCategoriesToolStripMenuItem = New ToolStripMenuItem(My.Resources.UI.OrganizeCategories)
        NetworkProviderToolStripMenuItem = New ToolStripMenuItem(My.Resources.UI.Network)
        LocalProviderToolStripMenuItem = New ToolStripMenuItem(My.Resources.UI.Local)
        PersonalizeAppListProviderToolStripMenuItem = New ToolStripMenuItem(My.Resources.UI.PersonalizeAppListProvider)
        PersonalizeAppListProviderToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {NetworkProviderToolStripMenuItem, LocalProviderToolStripMenuItem})
        OptionToolStripMenuItem = New ToolStripMenuItem(My.Resources.UI.Options)
        SettingContextMenuStrip = New ContextMenuStrip(components)
        SettingContextMenuStrip.Items.AddRange(New ToolStripItem() {OrganizeCategoriesToolStripMenuItem, PersonalizeAppListProviderToolStripMenuItem, OptionToolStripMenuItem})

        DesktopToolStripMenuItem = New ToolStripMenuItem(My.Resources.UI.Desktop)
        StartMenuToolStripMenuItem = New ToolStripMenuItem(My.Resources.UI.StartMenu)
        QuickLaunchToolStripMenuItem = New ToolStripMenuItem(My.Resources.UI.QuickLaunch)
        PinToolStripMenuItem = New ToolStripMenuItem(My.Resources.UI.Pin)
        BrowseToolStripMenuItem = New ToolStripMenuItem(My.Resources.Resources.Browse)
        ShortCutLocationContextMenuStrip = New ContextMenuStrip(components)
        ShortCutLocationContextMenuStrip.Items.AddRange(New ToolStripItem() {DesktopToolStripMenuItem, StartMenuToolStripMenuItem, QuickLaunchToolStripMenuItem, PinToolStripMenuItem, BrowseToolStripMenuItem})

        InfoExecuteStripMenuItem = New ToolStripMenuItem(My.Resources.UI.ExecuteButton)
        InfoRunAsExecuteStripMenuItem = New ToolStripMenuItem(My.Resources.UI.RunAsExecute)
        InfoShortcutStripMenuItem = New ToolStripMenuItem(My.Resources.UI.ShortcutButton)
        InfoShareStripMenuItem = New ToolStripMenuItem(My.Resources.UI.ShareButton)
        InfoCollectionStripMenuItem = New ToolStripMenuItem(My.Resources.UI.CollectButton)
        InfoClassificationStripMenuItem = New ToolStripMenuItem(My.Resources.UI.Classification)
        InfoBuyStripMenuItem = New ToolStripMenuItem(My.Resources.UI.Buy)
        InfoLanguagesStripMenuItem = New ToolStripMenuItem(My.Resources.UI.Languages)
        InfoSetAssociationsStripMenuItem = New ToolStripMenuItem(My.Resources.UI.SetAssociations)
        CommandDeleteStripMenuItem = New ToolStripMenuItem(My.Resources.UI.DeleteButton)
        AppContextMenuStrip = New ContextMenuStrip(components)
        AppContextMenuStrip.Items.AddRange(New ToolStripItem() {InfoExecuteStripMenuItem, InfoRunAsExecuteStripMenuItem, InfoShortcutStripMenuItem, InfoShareStripMenuItem, InfoCollectionStripMenuItem, InfoClassificationStripMenuItem, InfoBuyStripMenuItem, InfoLanguagesStripMenuItem, InfoSetAssociationsStripMenuItem, CommandDeleteStripMenuItem})

        ' One item per sort order; its index is the SortIndex it sets.
        Dim SortNames = ClassificationBase.SortNames
        For i = 0 To SortNames.Length - 1
            Dim Index = i
            SortContextMenuStrip.Items.Add(SortNames(i), Nothing, Sub(sender, e) SortTypeIndex = Index)
        Next

        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        BackColor = Color.White
        KeyPreview = False
        MinimumSize = DefaultSize
    End Sub

End Class
