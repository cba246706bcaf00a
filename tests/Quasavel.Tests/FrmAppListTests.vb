Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit
Imports Quasavel.IPCCore
Imports LordaRel
Imports LordaRel.FrmAppList

''' <summary>
''' FrmAppList's categories, its two views loaded from the service stand-in, and its boxes: hit
''' tests, keyboard moves, scrolling, search and sort, click and double click. The window opens under
''' Xvfb (run-tests.sh sets DISPLAY).
''' </summary>
Public Class FrmAppListTests
    Implements IDisposable

    ''' <summary>
    ''' Sort, search text and columns are shared by every category: each test starts from the
    ''' defaults and leaves them so.
    ''' </summary>
    Public Sub New()
        ClassificationBase.Filter = String.Empty
        ClassificationBase.SortIndex = 0
        ClassificationBase.Columns = 4
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ClassificationBase.Filter = String.Empty
        ClassificationBase.SortIndex = 0
    End Sub

#Region "Helpers"

    Private Shared Function NewApp(ByVal EnglishName As String) As App
        Return New App(New Channel.AppList With {.EnglishName = EnglishName, .Name = EnglishName, .DefaultExecutePath = "\" & EnglishName & ".exe"})
    End Function

    ''' <summary>
    ''' A category of Count apps named Prefix1, Prefix2 ..., added a minute apart.
    ''' </summary>
    Private Shared Function NewCategory(ByVal Prefix As String, ByVal Count As Integer) As CustomizeCategory
        Dim Category As New CustomizeCategory(Guid.NewGuid, Prefix)
        For i = 1 To Count
            Category.AddApps(Tuple.Create(NewApp(Prefix & i), New Date(2024, 1, 1).AddMinutes(i)))
        Next
        Return Category
    End Function

    ''' <summary>
    ''' A window showing the given categories in the Customize view, without the service.
    ''' </summary>
    Private Shared Function NewForm(ByVal ParamArray Categories As ClassificationBase()) As FrmAppList
        Dim Form As New FrmAppList()
        Invoke(Form, "InitAppList", New Object() {Categories})
        Return Form
    End Function

    Private Shared Function GetAppPosition(ByVal Form As FrmAppList, ByVal App As App, ByVal ClassificationIndex As Integer) As Rectangle
        Return CType(Invoke(Form, "GetAppPosition", App, ClassificationIndex), Rectangle)
    End Function

    Private Shared Function Center(ByVal Rectangle As Rectangle) As Point
        Return New Point(Rectangle.X + Rectangle.Width \ 2, Rectangle.Y + Rectangle.Height \ 2)
    End Function

    Private Shared Sub PressKey(ByVal Form As FrmAppList, ByVal Key As Keys)
        Invoke(Form, "AppListKeyDown", New KeyEventArgs(Key))
    End Sub

    ''' <summary>
    ''' The selected app's English name and its classification's index.
    ''' </summary>
    Private Shared Function Selection(ByVal Form As FrmAppList) As String
        Dim Selected = Field(Of App)(Form, "_SelectedApp")
        Return String.Format("{0}@{1}", If(Selected Is Nothing, "", Selected.EnglishName), Field(Of Integer)(Form, "_ActiveClassificationIndex"))
    End Function

    Private Shared Sub Select_(ByVal Form As FrmAppList, ByVal ClassificationIndex As Integer, ByVal AppIndex As Integer)
        Dim List = Field(Of ClassificationBase())(Form, "_ClassificationList")
        Invoke(Form, "SetSelectedApp", List(ClassificationIndex).Apps(AppIndex), ClassificationIndex)
    End Sub

    Private Shared Sub Mouse(ByVal Form As FrmAppList, ByVal Name As String, ByVal Point As Point, Optional ByVal Clicks As Integer = 1)
        Invoke(Form, Name, New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, Clicks, Point.X, Point.Y, 0))
    End Sub


#End Region

#Region "Categories"

    <Fact>
    Public Sub SearchTextAndSortOrderApplyToEveryCategory()
        Dim Work As New CustomizeCategory(Guid.NewGuid, "Work")
        Dim Games As New CustomizeCategory(Guid.NewGuid, "Games")
        Dim Zip = NewApp("ZipTool"), Pad = NewApp("TextPad"), Arc = NewApp("ArchiveKit"), Chess = NewApp("Chess")
        Work.AddApps(Tuple.Create(Zip, #1/3/2024#), Tuple.Create(Pad, #1/1/2024#), Tuple.Create(Arc, #1/2/2024#))
        Games.AddApps(Tuple.Create(Chess, #1/1/2024#), Tuple.Create(Pad, #1/5/2024#))

        ClassificationBase.SortIndex = 1
        Assert.Equal({"ArchiveKit", "TextPad", "ZipTool"}, Work.Apps.Select(Function(a) a.EnglishName))
        ClassificationBase.SortIndex = 2
        Assert.Equal({"ZipTool", "ArchiveKit", "TextPad"}, Work.Apps.Select(Function(a) a.EnglishName))
        ' The search ignores case and, like the sort, holds for every category at once.
        ClassificationBase.Filter = "PAD"
        Assert.Same(Pad, Work.Apps.Single())
        Assert.Same(Pad, Games.Apps.Single())
        ClassificationBase.Filter = ""
        ClassificationBase.SortIndex = 0
        Assert.Equal({"ZipTool", "TextPad", "ArchiveKit"}, Work.Apps.Select(Function(a) a.EnglishName))
    End Sub

    <Fact>
    Public Sub AddAppsKeepsOneOfEachNameAndRemoveAppsTakesByAppOrName()
        Dim Work = NewCategory("App", 3)
        Dim First = Work.Apps(0)
        Work.AddApps(Tuple.Create(First, Date.UtcNow), Tuple.Create(NewApp("App2"), Date.UtcNow))
        Assert.Equal(3, Work.Apps.Length)

        Work.RemoveApps(First)
        Work.RemoveApps("App3")
        Assert.Equal({"App2"}, Work.Apps.Select(Function(a) a.EnglishName))
    End Sub

    <Fact>
    Public Sub RecentAppsAreNewestFirstAndFollowAReload()
        Dim Recently As New RecentlyCategory()
        Dim Pad = NewApp("TextPad"), Arc = NewApp("ArchiveKit")
        Recently.AddApps(Tuple.Create(Pad, #1/1/2024#))
        Recently.AddApps(Tuple.Create(Arc, #1/2/2024#))
        ' Running TextPad again brings it to the front instead of adding it twice.
        Recently.AddApps(Tuple.Create(Pad, #1/3/2024#))
        Assert.Equal({"TextPad", "ArchiveKit"}, Recently.Apps.Select(Function(a) a.EnglishName))

        Dim NewPad = NewApp("TextPad")
        Recently.Refresh({NewPad, NewApp("PhotoView")})
        Assert.Same(NewPad, Recently.Apps.Single())
    End Sub

    <Fact>
    Public Sub HeightCountsTheBarAndWholeRows()
        ClassificationBase.Columns = 3
        ' 7 apps in 3 columns take 3 rows under the 50-pixel bar.
        Assert.Equal(50 + 3 * 90, NewCategory("App", 7).Height)
        Assert.Equal(50 + 2 * 90, NewCategory("App", 6).Height)
        ' A category with nothing to show takes no room, nor does one the search empties.
        Assert.Equal(0, NewCategory("App", 0).Height)
        ClassificationBase.Filter = "none"
        Assert.False(NewCategory("App", 2).HasBar)
    End Sub

    <Fact>
    Public Sub CatalogueCategoriesShareAppsAndTheUsersCategories()
        Dim Favourites As New Channel.AppListCategory(Guid.NewGuid, "Favourites", "Games")
        Dim Pad As New Channel.AppList With {.EnglishName = "TextPad", .Categories = {Favourites}}
        Dim Apps As New Dictionary(Of Channel.AppList, App)
        Dim Categories As New Dictionary(Of Channel.AppListCategory, CustomizeCategory)
        Dim Office As New SystemCategory(New Channel.AppSystemCategory With {.Caption = "Office", .Apps = {Pad}}, Apps, Categories)
        Dim Tools As New SystemCategory(New Channel.AppSystemCategory With {.Caption = "Tools", .Apps = {Pad, New Channel.AppList With {.EnglishName = "Zip"}}}, Apps, Categories)

        Assert.Same(Office.Apps(0), Tools.Apps(0))
        Dim Customize = Office.Apps(0).CustomizeCategories.Single()
        Assert.Equal(Favourites.ID, Customize.ID)
        Assert.Same(Customize, Categories(Favourites))
        Assert.Same(Office.Apps(0), Customize.Apps.Single())
        Assert.Empty(Tools.Apps(1).CustomizeCategories)
    End Sub

#End Region

#Region "Views"

    <Fact>
    Public Sub BothViewsLoadFromTheServiceAndShowTypeSwitchesBetweenThem()
        Using Service As New StandIn, Form As New FrmAppList()
            Service.SignIn()
            Form.Show()
            ' The first paint looks at the account, which asks the service and loads the Customize view.
            WaitFor(Function() Field(Of ClassificationBase())(Form, "_ClassificationList") IsNot Nothing)
            Dim List = Field(Of ClassificationBase())(Form, "_ClassificationList")
            Assert.Equal({"RecentlyCategory", "AllAppCategory", "CustomizeCategory", "CustomizeCategory"}, List.Select(Function(c) c.GetType.Name))
            Assert.Equal({"Favourites", "Work"}, List.Skip(2).Select(Function(c) c.LocalName))
            Assert.Equal({"ArchiveKit", "TextPad"}, List(1).Apps.Select(Function(a) a.EnglishName).OrderBy(Function(n) n))
            ' TextPad is one App in both of the user's categories.
            Assert.Same(List(2).Apps.Single(), List(3).Apps.Single(Function(a) a.EnglishName = "TextPad"))
            Assert.Equal(2, List(2).Apps.Single().CustomizeCategories.Count)

            Form.ShowType = ShowTypes.All
            Assert.Null(Field(Of ClassificationBase())(Form, "_ClassificationList"))
            WaitFor(Function() Field(Of ClassificationBase())(Form, "_ClassificationList") IsNot Nothing)
            List = Field(Of ClassificationBase())(Form, "_ClassificationList")
            Assert.Equal(ShowTypes.All, Form.ShowType)
            Assert.Equal({"Office", "Graphics", "Utilities"}, List.OfType(Of SystemCategory).Select(Function(c) c.LocalName))
            Assert.Equal(3, List(1).Apps.Length)
            Assert.Equal("Q"c, Field(Of Char)(Form, "_VirtualDiskLetter"))
        End Using
    End Sub

    <Fact>
    Public Sub ANullCategoryListShowsTheBuiltInsAndAListAfterTheWindowClosedIsDropped()
        ' The service answers Nothing for the user's categories.
        Using Service As New ServiceDomain(New ServiceAnswers), Form As New FrmAppList()
            Assert.NotEqual(IntPtr.Zero, Form.Handle)
            Invoke(Form, "GettingCustomizeAppList")
            WaitFor(Function() Field(Of ClassificationBase())(Form, "_ClassificationList") IsNot Nothing)
            Assert.Equal({"RecentlyCategory", "AllAppCategory"}, Field(Of ClassificationBase())(Form, "_ClassificationList").Select(Function(c) c.GetType.Name))

            Form.Dispose()
            Invoke(Form, "GettingSystemAppList")
        End Using
    End Sub

#End Region

#Region "Boxes"

    <Fact>
    Public Sub ArrowKeysMoveByColumnAcrossCategoriesWithApps()
        ' Four columns: A holds rows of 4, 4 and 2; C is empty and skipped.
        Using Form = NewForm(NewCategory("A", 10), NewCategory("B", 2), NewCategory("C", 0), NewCategory("D", 3))
            ClassificationBase.Columns = 4
            Select_(Form, 0, 6)
            ' Below A7 is no app: Down goes to the next category's first row, kept in its column
            ' when that row is long enough, else on its last app.
            PressKey(Form, Keys.Down)
            Assert.Equal("B2@1", Selection(Form))
            PressKey(Form, Keys.Down)
            Assert.Equal("D2@3", Selection(Form))
            ' Up lands in the same column of the last row above that has it.
            PressKey(Form, Keys.Up)
            Assert.Equal("B2@1", Selection(Form))
            PressKey(Form, Keys.Up)
            Assert.Equal("A10@0", Selection(Form))
            ' Left and Right run on through the categories in reading order.
            Select_(Form, 3, 0)
            PressKey(Form, Keys.Left)
            Assert.Equal("B2@1", Selection(Form))
            PressKey(Form, Keys.Right)
            Assert.Equal("D1@3", Selection(Form))
            Select_(Form, 3, 2)
            PressKey(Form, Keys.Right)
            Assert.Equal("D3@3", Selection(Form))
        End Using
    End Sub

    <Fact>
    Public Sub ScrollingIsClampedAndShowRowBringsARowIntoView()
        Using Form = NewForm(NewCategory("A", 24), NewCategory("B", 12))
            ClassificationBase.Columns = 4
            Dim ListHeight = CType(Invoke(Form, "GetAppListPosition"), Rectangle).Height
            ' 50 + 6 rows, then 50 + 3 rows of 90.
            Dim ScrollHeight = 50 + 6 * 90 + 50 + 3 * 90 - ListHeight
            Assert.Equal(ScrollHeight, CInt(Invoke(Form, "GetAppListScrollHeight")))
            Form.AppListScrollValue = 100000
            Assert.Equal(ScrollHeight, Form.AppListScrollValue)
            Form.AppListScrollValue = -5
            Assert.Equal(0, Form.AppListScrollValue)

            ' B's second row starts at 590 + 50 + 90 and has to end inside the list.
            Invoke(Form, "AppListScrollBarShowRow", 1, 1)
            Assert.Equal(590 + 50 + 90 + 90 - ListHeight, Form.AppListScrollValue)
            ' A row above the view is scrolled to its top.
            Invoke(Form, "AppListScrollBarShowRow", 0, 0)
            Assert.Equal(50, Form.AppListScrollValue)
            ' The down arrow moves the list 100 down, as the up arrow moves it up.
            Mouse(Form, "AppListScrollDownMouseDown", Point.Empty)
            Assert.Equal(150, Form.AppListScrollValue)
            ' The pointer finds the app under it after scrolling.
            Dim rectApp = GetAppPosition(Form, Field(Of ClassificationBase())(Form, "_ClassificationList")(0).Apps(5), 0)
            Assert.Equal("A6", CType(Invoke(Form, "GetAppByPoint", Center(rectApp), -1, -1, -1), App).EnglishName)
        End Using
    End Sub

    <Fact>
    Public Sub SearchBoxAndSortChangeWhatTheListShows()
        Using Form = NewForm(NewCategory("Zeta", 2), NewCategory("Alpha", 2))
            Dim FirstTile = Function() Center(New Rectangle(CType(Invoke(Form, "GetAppListPosition"), Rectangle).Location + New Size(0, 50), New Size(10, 10)))
            Field(Of TextBox)(Form, "SearchTextBox").Text = "alpha2"
            Assert.Equal("alpha2", Form.SearchText)
            ' Zeta shows nothing now, so Alpha2 is the first tile.
            Assert.Equal("Alpha2", CType(Invoke(Form, "GetAppByPoint", FirstTile(), -1, -1, -1), App).EnglishName)

            Form.SearchText = ""
            Form.SortTypeIndex = 2
            Assert.Equal("Zeta2", CType(Invoke(Form, "GetAppByPoint", FirstTile(), -1, -1, -1), App).EnglishName)
        End Using
    End Sub

    <Fact>
    Public Sub AClickSelectsAnAppAndADoubleClickRunsIt()
        Using Form = NewForm(NewCategory("A", 3))
            Dim Third = Field(Of ClassificationBase())(Form, "_ClassificationList")(0).Apps(2)
            Dim Point = Center(GetAppPosition(Form, Third, 0))
            Mouse(Form, "OnMouseDown", Point)
            Mouse(Form, "OnMouseUp", Point)
            Assert.Equal("A3@0", Selection(Form))

            Mouse(Form, "OnMouseDoubleClick", Point, 2)
            ' The run is recorded among the recent apps.
            Assert.Same(Third, Field(Of RecentlyCategory)(Form, "RecentlyAppsCategory").Apps.Single())
            ' A press on one app and a release on another selects nothing.
            Mouse(Form, "OnMouseDown", Center(GetAppPosition(Form, Field(Of ClassificationBase())(Form, "_ClassificationList")(0).Apps(0), 0)))
            Mouse(Form, "OnMouseUp", Point)
            Assert.Equal("A3@0", Selection(Form))
        End Using
    End Sub

#End Region

End Class
