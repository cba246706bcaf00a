Imports Quasavel.IPCCore
Imports Quasavel.IPCCore.Channel

Partial Public Class FrmAppList
    Inherits System.Windows.Forms.Form

#Region "App"

    ''' <summary>
    ''' One app of the catalogue as the window shows it. The loaders share one instance per
    ''' Channel.AppList through the Dictionary(Of AppList, App) they pass to every category.
    ''' </summary>
    Public Class App

        Public ReadOnly Property EnglishName As String
        Public ReadOnly Property Name As String
        ''' <summary>
        ''' Relative to the app's folder, beginning with "\".
        ''' </summary>
        Public ReadOnly Property DefaultExecutePath As String
        Public ReadOnly Property Shortcuts As AppList.Shortcut()
        ''' <summary>
        ''' The user's categories that hold this app.
        ''' </summary>
        Public ReadOnly Property CustomizeCategories As New List(Of CustomizeCategory)
        Public ReadOnly Property Introduction As String
        Public ReadOnly Property ScreenShotList As String()
        ''' <summary>
        ''' The tile's icon; Nothing when the catalogue sends none or its bytes are no image.
        ''' </summary>
        Public ReadOnly Property Icon As Image

        Public Sub New(ByVal AppList As AppList)
            EnglishName = AppList.EnglishName
            Name = If(String.IsNullOrEmpty(AppList.Name), AppList.EnglishName, AppList.Name)
            DefaultExecutePath = AppList.DefaultExecutePath
            Shortcuts = If(AppList.Shortcuts, New AppList.Shortcut() {})
            Introduction = AppList.Introduction
            ScreenShotList = AppList.ScreenShotList
            If AppList.Icon IsNot Nothing AndAlso AppList.Icon.Length > 0 Then
                Try
                    Icon = New Bitmap(New IO.MemoryStream(AppList.Icon))
                Catch ex As ArgumentException
                    Icon = Nothing
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The App of AppList in the shared dictionary, made on first use.
        ''' </summary>
        Public Shared Function GetApp(ByVal AppList As AppList, ByVal Apps As Dictionary(Of AppList, App)) As App
            Dim Result As App = Nothing
            If Not Apps.TryGetValue(AppList, Result) Then
                Result = New App(AppList)
                Apps.Add(AppList, Result)
            End If
            Return Result
        End Function

    End Class

#End Region

#Region "Classification"

    ''' <summary>
    ''' A category of the app list. Sort order, search text and column count are shared, so they
    ''' apply to every category at once.
    ''' </summary>
    Public MustInherit Class ClassificationBase

        ''' <summary>
        ''' The names of the sort orders, by SortIndex: the category's own order, by name, newest
        ''' first.
        ''' </summary>
        Public Shared ReadOnly Property SortNames As String()
            Get
                Return {My.Resources.UI.SortDefault, My.Resources.UI.SortName, My.Resources.UI.SortTime}
            End Get
        End Property

        Private Shared _Columns As Integer = 5
        Private Shared _SortIndex As Integer
        Private Shared _Filter As String = String.Empty
        ''' <summary>
        ''' Grows whenever a shared setting changes, so every category rebuilds its view.
        ''' </summary>
        Private Shared _Generation As Integer

        Public Shared Property Columns As Integer
            Get
                Return _Columns
            End Get
            Set(ByVal value As Integer)
                _Columns = Math.Max(1, value)
            End Set
        End Property

        Public Shared Property SortIndex As Integer
            Get
                Return _SortIndex
            End Get
            Set(ByVal value As Integer)
                _SortIndex = value
                _Generation += 1
            End Set
        End Property

        ''' <summary>
        ''' The search text: an app is shown when its name or English name holds it, ignoring case.
        ''' </summary>
        Public Shared Property Filter As String
            Get
                Return _Filter
            End Get
            Set(ByVal value As String)
                _Filter = If(value, String.Empty)
                _Generation += 1
            End Set
        End Property

        ''' <summary>
        ''' Every app of the category with the UTC time it came in, in the category's own order.
        ''' </summary>
        Protected ReadOnly _Items As New List(Of Tuple(Of App, Date))
        Private _Apps As App()
        Private _AppsGeneration As Integer

        Public MustOverride ReadOnly Property ID As Guid
        Public MustOverride ReadOnly Property LocalName As String

        ''' <summary>
        ''' An icon name of My.Resources.Icons; Nothing for none.
        ''' </summary>
        Public Overridable ReadOnly Property BackgroundImageFileName As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The apps the search text lets through, in the sort order.
        ''' </summary>
        Public ReadOnly Property Apps As App()
            Get
                If _Apps Is Nothing OrElse _AppsGeneration <> _Generation Then
                    Dim Items As IEnumerable(Of Tuple(Of App, Date)) = _Items.Where(Function(t) _Filter.Length = 0 OrElse
                        t.Item1.Name.IndexOf(_Filter, StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse
                        t.Item1.EnglishName.IndexOf(_Filter, StringComparison.CurrentCultureIgnoreCase) >= 0)
                    Select Case _SortIndex
                        Case 1
                            Items = Items.OrderBy(Function(t) t.Item1.Name, StringComparer.CurrentCultureIgnoreCase)
                        Case 2
                            Items = Items.OrderByDescending(Function(t) t.Item2)
                    End Select
                    _Apps = Items.Select(Function(t) t.Item1).ToArray()
                    _AppsGeneration = _Generation
                End If
                Return _Apps
            End Get
        End Property

        ''' <summary>
        ''' Adds each app the category does not hold yet (by English name).
        ''' </summary>
        Public Overridable Sub AddApps(ByVal ParamArray Apps As Tuple(Of App, Date)())
            For Each Item In Apps
                If Not _Items.Exists(Function(t) t.Item1.EnglishName = Item.Item1.EnglishName) Then _Items.Add(Item)
            Next
            _Apps = Nothing
        End Sub

        Public Sub RemoveApps(ByVal ParamArray Apps As App())
            _Items.RemoveAll(Function(t) Array.IndexOf(Apps, t.Item1) >= 0)
            _Apps = Nothing
        End Sub

        Public Sub RemoveApps(ByVal EnglishName As String)
            _Items.RemoveAll(Function(t) t.Item1.EnglishName = EnglishName)
            _Apps = Nothing
        End Sub

        Public Sub ClearApps()
            _Items.Clear()
            _Apps = Nothing
        End Sub

        Public Overridable ReadOnly Property RowHeight As Integer
            Get
                Return 90
            End Get
        End Property

        ''' <summary>
        ''' A category with no app to show takes no room in the app list, not even its 50-pixel
        ''' title bar.
        ''' </summary>
        Public ReadOnly Property HasBar As Boolean
            Get
                Return Apps.Length > 0
            End Get
        End Property

        ''' <summary>
        ''' The bar plus one row per Columns apps: 7 apps in 5 columns give 50 + 2 * 90 = 230.
        ''' </summary>
        Public ReadOnly Property Height As Integer
            Get
                Return If(HasBar, 50, 0) + CInt(Math.Ceiling(Apps.Length / Columns)) * RowHeight
            End Get
        End Property

        ''' <summary>
        ''' A built-in category equals a catalogue category of the same ID.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is AppSystemCategory Then Return CType(obj, AppSystemCategory).ID = ID
            Return MyBase.Equals(obj)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return MyBase.GetHashCode()
        End Function

    End Class

    ''' <summary>
    ''' The apps run from this window, newest first.
    ''' </summary>
    Public Class RecentlyCategory
        Inherits ClassificationBase

        Public Shared ReadOnly CategoryId As New Guid("7d3c2f61-4a52-4c8e-9b1e-2f6c1a0e5b01")

        Public Overrides ReadOnly Property ID As Guid
            Get
                Return CategoryId
            End Get
        End Property

        Public Overrides ReadOnly Property LocalName As String
            Get
                Return My.Resources.UI.Recently
            End Get
        End Property

        ''' <summary>
        ''' A run moves an app already here to the front with its new time.
        ''' </summary>
        Public Overrides Sub AddApps(ByVal ParamArray Apps As Tuple(Of App, Date)())
            For Each Item In Apps
                RemoveApps(Item.Item1.EnglishName)
                _Items.Insert(0, Item)
            Next
        End Sub

        ''' <summary>
        ''' After a reload, points every entry at the new App of the same English name and drops
        ''' those the new list lacks.
        ''' </summary>
        Public Sub Refresh(ByVal Apps As IEnumerable(Of App))
            Dim ByName As New Dictionary(Of String, App)
            For Each App In Apps
                ByName(App.EnglishName) = App
            Next
            Dim Items = _Items.Where(Function(t) ByName.ContainsKey(t.Item1.EnglishName)).Select(Function(t) Tuple.Create(ByName(t.Item1.EnglishName), t.Item2)).ToArray()
            ClearApps()
            _Items.AddRange(Items)
        End Sub

    End Class

    ''' <summary>
    ''' Every app of the loaded list.
    ''' </summary>
    Public Class AllAppCategory
        Inherits ClassificationBase

        Public Shared ReadOnly CategoryId As New Guid("7d3c2f61-4a52-4c8e-9b1e-2f6c1a0e5b02")

        Public Overrides ReadOnly Property ID As Guid
            Get
                Return CategoryId
            End Get
        End Property

        Public Overrides ReadOnly Property LocalName As String
            Get
                Return My.Resources.UI.All
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One of the user's own categories.
    ''' </summary>
    Public Class CustomizeCategory
        Inherits ClassificationBase

        Private ReadOnly _ID As Guid
        Private ReadOnly _LocalName As String
        Private ReadOnly _BackgroundImageFileName As String

        Public Sub New(ByVal ID As Guid, ByVal LocalName As String)
            Me.New(ID, LocalName, Nothing)
        End Sub

        Public Sub New(ByVal ID As Guid, ByVal LocalName As String, ByVal BackgroundImageFileName As String)
            _ID = ID
            _LocalName = LocalName
            _BackgroundImageFileName = BackgroundImageFileName
        End Sub

        ''' <summary>
        ''' The account's category with its apps, each the shared App of the dictionary.
        ''' </summary>
        Public Sub New(ByVal Category As AppListCategory, ByVal Apps As Dictionary(Of AppList, App))
            Me.New(Category.ID, Category.Caption, Category.BackgroundImageFileName)
            For Each Item In If(Category.Apps, New Tuple(Of AppList, Date)() {})
                Dim App = FrmAppList.App.GetApp(Item.Item1, Apps)
                AddApps(Tuple.Create(App, Item.Item2))
                If Not App.CustomizeCategories.Contains(Me) Then App.CustomizeCategories.Add(Me)
            Next
        End Sub

        Public Overrides ReadOnly Property ID As Guid
            Get
                Return _ID
            End Get
        End Property

        Public Overrides ReadOnly Property LocalName As String
            Get
                Return _LocalName
            End Get
        End Property

        Public Overrides ReadOnly Property BackgroundImageFileName As String
            Get
                Return _BackgroundImageFileName
            End Get
        End Property

        ''' <summary>
        ''' The category as OnUpdateAppListCategories takes it: ID, name and icon, no apps.
        ''' </summary>
        Public Shared Narrowing Operator CType(ByVal Category As CustomizeCategory) As AppListCategory
            Return New AppListCategory(Category.ID, Category.LocalName, Category.BackgroundImageFileName)
        End Operator

    End Class

    ''' <summary>
    ''' A category of the catalogue, shown in the All view.
    ''' </summary>
    Public Class SystemCategory
        Inherits ClassificationBase

        Private ReadOnly _ID As Guid
        Private ReadOnly _LocalName As String

        ''' <summary>
        ''' Apps and the user's categories are shared through the two dictionaries, so an app in
        ''' several catalogue categories is one App that knows each user category holding it.
        ''' </summary>
        Public Sub New(ByVal Category As AppSystemCategory, ByVal Apps As Dictionary(Of AppList, App), ByVal Categories As Dictionary(Of AppListCategory, CustomizeCategory))
            _ID = Category.ID
            _LocalName = Category.Caption
            For Each AppList In If(Category.Apps, New AppList() {})
                Dim App = FrmAppList.App.GetApp(AppList, Apps)
                AddApps(Tuple.Create(App, Date.MinValue))
                For Each ListCategory In If(AppList.Categories, New AppListCategory() {})
                    Dim Customize As CustomizeCategory = Nothing
                    If Not Categories.TryGetValue(ListCategory, Customize) Then
                        Customize = New CustomizeCategory(ListCategory.ID, ListCategory.Caption, ListCategory.BackgroundImageFileName)
                        Categories.Add(ListCategory, Customize)
                    End If
                    If Not App.CustomizeCategories.Contains(Customize) Then
                        App.CustomizeCategories.Add(Customize)
                        Customize.AddApps(Tuple.Create(App, Date.MinValue))
                    End If
                Next
            Next
        End Sub

        Public Overrides ReadOnly Property ID As Guid
            Get
                Return _ID
            End Get
        End Property

        Public Overrides ReadOnly Property LocalName As String
            Get
                Return _LocalName
            End Get
        End Property

    End Class

#End Region

#Region "Lists"

    ''' <summary>
    ''' Shows the loaded categories of the Customize view; the built-in ones come first in the array.
    ''' </summary>
    Private Sub InitAppList(ByVal ClassificationList As ClassificationBase())
        SetClassificationList(ClassificationList, ClassificationList.OfType(Of CustomizeCategory)())
    End Sub

    ''' <summary>
    ''' Shows the built-in categories followed by the catalogue's categories of the All view.
    ''' </summary>
    Private Sub InitAppList(ByVal ClassificationList As ClassificationBase(), ByVal SystemClassificationList As SystemCategory())
        SetClassificationList(ClassificationList.Concat(SystemClassificationList).ToArray(), SystemClassificationList)
    End Sub

    ''' <summary>
    ''' The All category gathers every app of the loaded categories, and the recent apps are moved
    ''' onto the newly loaded App objects. Selection, hover and scrolling start afresh.
    ''' </summary>
    Private Sub SetClassificationList(ByVal ClassificationList As ClassificationBase(), ByVal Loaded As IEnumerable(Of ClassificationBase))
        Dim AllApps As New List(Of App)
        For Each Category In Loaded
            For Each App In Category.Apps
                If Not AllApps.Contains(App) Then AllApps.Add(App)
            Next
        Next
        AllAppsCategory.ClearApps()
        AllAppsCategory.AddApps(AllApps.Select(Function(App) Tuple.Create(App, Date.MinValue)).ToArray())
        RecentlyAppsCategory.Refresh(AllApps)
        _ClassificationList = ClassificationList
        _SelectedApp = Nothing
        _ActiveClassificationIndex = -1
        _MouseOnApp = Nothing
        _MouseOnClassificationIndex = -1
        _AppListScrollValue = 0
        _ClassificationScrollValue = 0
        _SelectedClassification = If(ClassificationList.Length > 0, ClassificationList(0), Nothing)
        _DrawInfoBox = True
    End Sub

    ''' <summary>
    ''' Drops the shown list before another view loads: nothing stays selected or hovered.
    ''' </summary>
    Private Sub FreeClassificationList()
        _SelectedApp = Nothing
        _ActiveClassificationIndex = -1
        _MouseOnApp = Nothing
        _MouseOnClassificationIndex = -1
        _SelectedClassification = Nothing
        _AppListScrollValue = 0
        _ClassificationScrollValue = 0
        _DrawInfoBox = True
    End Sub

    ''' <summary>
    ''' True when the category shows at least one app; keyboard moves skip the others.
    ''' </summary>
    Private Shared Function HasApp(ByVal Classification As ClassificationBase) As Boolean
        Return Classification.Apps.Length > 0
    End Function

    Private Shared Function GetCustomizeCategoryId(ByVal Category As CustomizeCategory) As Guid
        Return Category.ID
    End Function

    ''' <summary>
    ''' Puts a run app at the front of the recent apps.
    ''' </summary>
    Private Sub RecordRun(ByVal App As App)
        RecentlyAppsCategory.AddApps(Tuple.Create(App, Date.UtcNow))
        Invalidate(GetAppListPosition())
        Invalidate(GetAppListScrollBarPosition())
    End Sub

#End Region

#Region "Login"

    Private _LoginAccount As String
    Private _LastCheckLoginStatusTime As Date
    Private _VirtualDiskLetter As Char

    ''' <summary>
    ''' Asks the service for the signed-in account and the virtual disk's letter, then loads the
    ''' list of the current view. Runs on its own thread.
    ''' </summary>
    Private Sub LoadLoginState()
        Dim ipcChannel = Channel.GetChannel()
        If ipcChannel Is Nothing Then Return
        _LoginAccount = ipcChannel.OnGetVirtualDiskAccount(Process.GetCurrentProcess().Id)
        _VirtualDiskLetter = ipcChannel.OnGetVirtualDiskDriveLetter()
        ReloadAppList()
        If IsHandleCreated Then BeginInvoke(New Action(Sub() Invalidate()))
    End Sub

    ''' <summary>
    ''' True when the user is signed in. When not, and Show is True, FrmSelectAppShortCutType signs
    ''' the virtual disk in, and the account and drive letter are read again.
    ''' </summary>
    Private Function LoginVirtualDisk(ByVal Show As Boolean) As Boolean
        If IsLogin Then Return True
        If Not Show Then Return False
        Using frmSelect As New FrmSelectAppShortCutType()
            If frmSelect.ShowDialog(Me) <> DialogResult.OK Then Return False
        End Using
        Dim ipcChannel = Channel.GetChannel()
        If ipcChannel Is Nothing Then Return False
        _LoginAccount = ipcChannel.OnGetVirtualDiskAccount(Process.GetCurrentProcess().Id)
        _VirtualDiskLetter = ipcChannel.OnGetVirtualDiskDriveLetter()
        Invalidate()
        Return IsLogin
    End Function

#End Region

End Class
