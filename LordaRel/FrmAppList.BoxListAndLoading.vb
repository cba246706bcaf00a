' Registers the form's custom-drawn regions and loads the app categories shown in them.
' InitBoxList fills _BoxList with one BoxPosition per region. Each entry pairs a position function
' and a draw routine with an optional cursor and input handlers. The two loaders start the
' progress timer and query the IPC channel on a background thread. They then hand the built
' category list back to the UI thread, which fills the list, sets ShowType, stops the timer and
' repaints. SetSelectedClassification scrolls the app list to a category, and ShowCategorySelector
' lets the user add an app to custom categories and sends the result over the channel.
Imports Quasavel.IPCCore
Imports Quasavel.IPCCore.Channel

Imports System.Threading
Partial Public Class FrmAppList
    Inherits System.Windows.Forms.Form

#Region "Fields"

    ''' <summary>
    ''' Category currently highlighted; set through SetSelectedClassification, which also scrolls
    ''' the app list to it and repaints the classification list and sort drop-down.
    ''' </summary>
    Dim _SelectedClassification As ClassificationBase
    ''' <summary>
    ''' Categories in display order. Their Height values are summed to find a category's scroll
    ''' offset, and in the customize view ShowCategorySelector inserts new categories into it.
    ''' </summary>
    Dim _ClassificationList As ClassificationBase()
    ''' <summary>
    ''' Every drawn or interactive region of the form, in registration order; ReadOnly fixes the
    ''' list instance, not its contents.
    ''' </summary>
    Private ReadOnly _BoxList As List(Of BoxPosition)

#End Region

#Region "Methods"

    ''' <summary>
    ''' Rebuilds the region table. The order of the four calls fixes the order of entries in
    ''' _BoxList: header, info box, app list, then classification list. The shared BoxPosition.Clear
    ''' call runs before any region is added.
    ''' </summary>
    Private Overloads Sub InitBoxList()
        BoxPosition.Clear()
        InitHeader()
        InitInfoBox()
        InitAppList()
        InitClassificationList()
    End Sub

    ''' <summary>
    ''' Registers the app list and the controls around it. In each BoxPosition the first two
    ''' arguments are the position function and the draw routine, and the fifth is the cursor, where
    ''' Nothing keeps the default. Handlers follow in fixed argument slots, and every handler named
    ''' with Click sits in the sixteenth argument. The Nothing placeholders must keep their count
    ''' when a slot is changed.
    ''' </summary>
    Private Sub InitAppList()
        _BoxList.Add(New BoxPosition(
                              AddressOf GetSortDropDownListPosition,
                              AddressOf DrawSortDropDownList,
                              True, False,
                              Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf SortDropDownListClick))
        ' The setting text, like the sort drop-down above, passes True and False as its two flags,
        ' a hand cursor and only a click handler.
        _BoxList.Add(New BoxPosition(
                              AddressOf GetSettingTextPosition,
                              AddressOf DrawSettingText,
                              True, False,
                              Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf SettingTextClick))
        ' The app list takes the most handlers. AppListMouseMove fills both the sixth and tenth
        ' argument, AppListDoubleClick the seventeenth, False the eighteenth and AppListPan the
        ' nineteenth. It passes no cursor, so the cursor stays the default over it.
        _BoxList.Add(New BoxPosition(
                              AddressOf GetAppListPosition,
                              AddressOf DrawAppList,
                              False, False, Nothing,
                              AddressOf AppListMouseMove,
                              Nothing,
                              AddressOf AppListMouseUp,
                              AddressOf AppListMouseWheel,
                              AddressOf AppListMouseMove,
                              Nothing,
                              AddressOf AppListMouseOut,
                              AddressOf AppListKeyDown,
                              Nothing,
                              AddressOf AppListKeyUp,
                              Nothing,
                              AddressOf AppListDoubleClick,
                              False,
                              AddressOf AppListPan))
        _BoxList.Add(New BoxPosition(
                              AddressOf GetAppListTextPosition,
                              AddressOf DrawAppListText,
                              True, False,
                              Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf AppListTextClick))
        _BoxList.Add(New BoxPosition(
                              AddressOf GetPersonalizeAppListTextPosition,
                              AddressOf DrawPersonalizeAppListText,
                              True, False,
                              Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf PersonalizeAppListTextClick))
        ' The scroll bar and the two scroll buttons below pass one MouseDown handler to both the
        ' sixth and seventh argument and True as the eighteenth. The bar also shares
        ' AppListMouseWheel with the list, so the wheel reaches the same handler from either
        ' region.
        _BoxList.Add(New BoxPosition(
                              AddressOf GetAppListScrollBarPosition,
                              AddressOf DrawAppListScrollBar,
                              False, False, Cursors.Hand,
                              AddressOf AppListScrollBarMouseDown,
                              AddressOf AppListScrollBarMouseDown,
                              Nothing,
                              AddressOf AppListMouseWheel,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              True,
                              AddressOf AppListScrollBarPan))
        _BoxList.Add(New BoxPosition(
                              AddressOf GetAppListScrollUpPosition,
                              AddressOf DrawAppListScrollUp,
                              False, False, Cursors.Hand,
                              AddressOf AppListScrollUpMouseDown,
                              AddressOf AppListScrollUpMouseDown,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              True))
        _BoxList.Add(New BoxPosition(
                              AddressOf GetAppListScrollDownPosition,
                              AddressOf DrawAppListScrollDown,
                              False, False, Cursors.Hand,
                              AddressOf AppListScrollDownMouseDown,
                              AddressOf AppListScrollDownMouseDown,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              True))
        ' The login button registers only a click handler and is the last region of this group.
        _BoxList.Add(New BoxPosition(
                              AddressOf GetLoginButtonPosition,
                              AddressOf DrawLoginButton,
                              False, False, Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf LoginButtonClick))
    End Sub
    ''' <summary>
    ''' Registers the classification list between its up and down buttons. The buttons mirror the
    ''' app list's scroll buttons, with one handler in the sixth and seventh argument and True as
    ''' the eighteenth.
    ''' </summary>
    Private Sub InitClassificationList()
        _BoxList.Add(New BoxPosition(
                              AddressOf GetClassificationUpPosition,
                              AddressOf DrawClassificationUp,
                              False, False, Cursors.Hand,
                              AddressOf ClassificationUpMouseDown,
                              AddressOf ClassificationUpMouseDown,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              True))
        ' Unlike the app list, the classification list takes its click handler in the sixteenth
        ' argument rather than a double-click in the seventeenth, and it passes True as the
        ' eighteenth.
        _BoxList.Add(New BoxPosition(
                              AddressOf GetClassificationListPosition,
                              AddressOf DrawClassificationList,
                              False, False, Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf ClassificationListMouseWheel,
                              AddressOf ClassificationListMouseMove,
                              Nothing,
                              AddressOf ClassificationListMouseOut,
                              AddressOf ClassificationListKeyDown,
                              Nothing,
                              Nothing,
                              AddressOf ClassificationListClick,
                              Nothing,
                              True,
                              AddressOf ClassificationListPan))
        _BoxList.Add(New BoxPosition(
                              AddressOf GetClassificationDownPosition,
                              AddressOf DrawClassificationDown,
                              False, False, Cursors.Hand,
                              AddressOf ClassificationDownMouseDown,
                              AddressOf ClassificationDownMouseDown,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              True))
    End Sub
    ''' <summary>
    ''' Registers the info panel with its command bar and buttons. The panel itself passes only its
    ''' position and draw routines and False as the eighteenth argument, so it is drawn but has no
    ''' input handlers.
    ''' </summary>
    Private Sub InitInfoBox()
        _BoxList.Add(New BoxPosition(
                              AddressOf GetInfoBoxPosition,
                              AddressOf DrawInfoBox,
                              False, False,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              False))
        ' The command bar uses the eleventh and twelfth argument for its enter and out handlers
        ' and passes an explicit Nothing as the nineteenth.
        _BoxList.Add(New BoxPosition(
                              AddressOf GetCommandBarPosition,
                              AddressOf DrawCommandBar,
                              False, False,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf CommandBarMouseEnter,
                              AddressOf CommandBarMouseOut,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              False, Nothing))

        ' Each command button and the read-more text pass True for both leading flags, a hand
        ' cursor, the click handler in the sixteenth argument and True as the eighteenth; only the
        ' routines and handlers differ.
        _BoxList.Add(New BoxPosition(
                              AddressOf GetCommandDeleteButtonPosition,
                              AddressOf DrawCommandDeleteButton,
                              True, True, Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf CommandDeleteButtonClick,
                              Nothing,
                              True))

        _BoxList.Add(New BoxPosition(
                              AddressOf GetCommandShareButtonPosition,
                              AddressOf DrawCommandShareButton,
                              True, True, Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf CommandShareButtonClick,
                              Nothing,
                              True))

        _BoxList.Add(New BoxPosition(
                              AddressOf GetCommandShortcutButtonPosition,
                              AddressOf DrawCommandShortcutButton,
                              True, True, Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf CommandShortcutButtonClick,
                              Nothing,
                              True))

        _BoxList.Add(New BoxPosition(
                              AddressOf GetCommandExecuteButtonPosition,
                              AddressOf DrawCommandExecuteButton,
                              True, True, Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf CommandExecuteButtonClick,
                              Nothing,
                              True))

        _BoxList.Add(New BoxPosition(
                              AddressOf GetCommandCollectionButtonPosition,
                              AddressOf DrawCommandCollectionButton,
                              True, True, Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf CommandCollectionButtonClick,
                              Nothing,
                              True))

        ' The read-more text is registered last, so it follows all command buttons in _BoxList.
        _BoxList.Add(New BoxPosition(
                              AddressOf GetInfoReadMoreTextPosition,
                              AddressOf DrawInfoReadMoreText,
                              True, True, Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf InfoReadMoreTextClick,
                              Nothing,
                              True))
    End Sub
    ''' <summary>
    ''' Registers the header regions: logo, banner, login name, control box and search bar. Banner
    ''' and login name pass only their position and draw routines.
    ''' </summary>
    Private Sub InitHeader()
        _BoxList.Add(New BoxPosition(
                              AddressOf GetLogoPosition,
                              AddressOf DrawLogo,
                              False, False, Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf LogoClick))
        _BoxList.Add(New BoxPosition(
                              AddressOf GetBannerPosition,
                              AddressOf DrawBanner,
                              False, False, Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing))
        _BoxList.Add(New BoxPosition(
                              AddressOf GetLoginNamePosition,
                              AddressOf DrawLoginName,
                              False, False, Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing))
        ' The control box is the only header region whose first flag is False and second flag
        ' True.
        _BoxList.Add(New BoxPosition(
                              AddressOf GetControlBoxPosition,
                              AddressOf DrawControlBox,
                              False, True, Cursors.Hand,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf ControlBoxClick))
        ' The search bar passes SearchBarMouseMove in the tenth argument, the slot the app list
        ' uses for its second mouse-move handler, and no cursor.
        _BoxList.Add(New BoxPosition(
                              AddressOf GetSearchBarPosition,
                              AddressOf DrawSearchBar,
                              True, False, Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf SearchBarMouseMove,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              AddressOf SearchBarClick))
    End Sub

    ''' <summary>
    ''' Loads the user's custom categories, but only when logged in; otherwise neither the timer nor
    ''' the worker starts. The progress timer starts here on the UI thread and is stopped by the
    ''' worker's BeginInvoke callback.
    ''' </summary>
    Private Sub GetCustomizeAppList()
        If Not IsLogin Then
            Return
        End If
        _ProgressTimer.Start()
        ' A background thread keeps the blocking channel retry off the UI thread.
        Dim t = New Thread(AddressOf GettingCustomizeAppList) With {.IsBackground = True}
        t.Start()
    End Sub
    Private Sub GettingCustomizeAppList()
        ' The request carries this process's ID and the current UI culture's LCID.
        Dim pid = Process.GetCurrentProcess().Id
        Dim ipcChannel As Channel
        ' Retries every 500 ms with no limit and discards every error from GetChannel, so this
        ' thread only moves on once a channel exists. It is a background thread, so its retries
        ' do not keep the process alive after the window closes.
        Do
            Try
                ipcChannel = Channel.GetChannel()
                If ipcChannel IsNot Nothing Then Exit Do
            Catch
            End Try
            Thread.Sleep(500)
        Loop
        Dim list As AppListCategory()
        Try
            ' Any failure of the call, or a null reply, leaves an empty list, so only the two
            ' built-in categories are shown.
            list = If(ipcChannel.OnGetAppList(pid, Globalization.CultureInfo.CurrentUICulture.LCID), New AppListCategory() {})
        Catch
            list = New AppListCategory() {}
        End Try
        ' One dictionary is passed to every CustomizeCategory constructor, so all of them receive
        ' the same instance.
        Dim apps As New Dictionary(Of AppList, App)
        Dim classificationlist = New List(Of ClassificationBase)
        ' The display order is fixed: recent apps, all apps, then each custom category in the
        ' order the reply lists them. A reply of three categories gives five entries.
        classificationlist.Add(RecentlyAppsCategory)
        classificationlist.Add(AllAppsCategory)
        classificationlist.AddRange(Array.ConvertAll(list, Function(Category) New CustomizeCategory(Category, apps)))
        Try
            ' The lambda captures classificationlist and turns it into an array on the UI thread.
            ' ShowType is set after InitAppList, and CreateBitmap runs before Invalidate, so the
            ' repaint that Invalidate triggers comes after the bitmap is rebuilt.
            BeginInvoke(New Action(
                                Sub()
                                    InitAppList(classificationlist.ToArray)
                                    ShowType = ShowTypes.Customize
                                    _ProgressTimer.Stop()
                                    CreateBitmap()
                                    Invalidate()
                                End Sub))
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Loads the system categories for the all-apps view. Unlike the customize loader, it runs
    ''' whether or not the user is logged in.
    ''' </summary>
    Private Sub GetSystemAppList()
        _ProgressTimer.Start()
        Dim t = New Thread(AddressOf GettingSystemAppList) With {.IsBackground = True}
        t.Start()
    End Sub
    Private Sub GettingSystemAppList()
        ' Waits for a channel with the same 500 ms retry as the customize loader, then sends this
        ' process's ID and the UI culture's LCID.
        Dim pid = Process.GetCurrentProcess().Id
        Dim ipcChannel As Channel
        Do
            Try
                ipcChannel = Channel.GetChannel()
                If ipcChannel IsNot Nothing Then Exit Do
            Catch
            End Try
            Thread.Sleep(500)
        Loop
        Dim list As AppSystemCategory()
        Try
            ' Categories equal to either built-in category are dropped from the reply, because the
            ' UI callback puts the two built-ins in front itself. A null reply becomes an empty
            ' array before the filter, so Where never sees Nothing.
            list = If(ipcChannel.OnGetAllAppList(pid, Globalization.CultureInfo.CurrentUICulture.LCID), New AppSystemCategory() {}).Where(Function(category) _
                                                 RecentlyAppsCategory.Equals(category) = False _
                                                 AndAlso AllAppsCategory.Equals(category) = False _
                                                 AndAlso RecentlyAppsCategory.Equals(category) = False).ToArray()
        Catch
            list = New AppSystemCategory() {}
        End Try
        ' Both dictionaries are passed to every SystemCategory constructor, so all system
        ' categories share the same two instances.
        Dim apps As New Dictionary(Of AppList, App)
        Dim customizeCategories As New Dictionary(Of AppListCategory, CustomizeCategory)
        Dim systemclassificationlist = New List(Of SystemCategory)(Array.ConvertAll(list, Function(Category) New SystemCategory(Category, apps, customizeCategories)))

        ' Runs the UI updates on the form's thread, then stops the progress timer that was started
        ' before the worker began. BeginInvoke throws once the window handle is gone, when the form
        ' closed during loading, and that is ignored here.
        Try
            BeginInvoke(New Action(
                                 Sub()
                                     ' The built-ins go in as their own array and the system
                                     ' categories as a second array, whereas the customize path
                                     ' passes one combined array.
                                     InitAppList(New ClassificationBase() {RecentlyAppsCategory, AllAppsCategory}, systemclassificationlist.ToArray)
                                     ShowType = ShowTypes.All
                                     _ProgressTimer.Stop()
                                     CreateBitmap()
                                     Invalidate()
                                 End Sub))
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Scrolls the app list so that the chosen category's section starts at the top, by summing the
    ''' Height of every category before it. With heights 40, 60 and 50, choosing the third gives
    ''' 100. Matching is by reference, so an equal but different instance is not found; the scroll
    ''' value then stays as it was, yet the selection still changes. _ClassificationList must be
    ''' set, or the loop throws.
    ''' </summary>
    Private Sub SetSelectedClassification(value As ClassificationBase)
        ' Nothing for an Integer is 0, so the sum starts at zero.
        Dim top As Integer = Nothing
        For Each item In _ClassificationList
            If ReferenceEquals(value, item) Then
                AppListScrollValue = top
                Exit For
            End If
            top += item.Height
        Next
        _SelectedClassification = value
        Invalidate(GetClassificationListPosition)
        Invalidate(GetSortDropDownListPosition)
    End Sub
    ''' <summary>
    ''' Lets the user add App to custom categories. The dialog lists only those categories from
    ''' CustomizeClassificationList that App does not already hold, each as an (ID, local name,
    ''' background image file, False) tuple. Cancelling changes nothing. On OK the app's category
    ''' list is rebuilt, any new categories are sent over the channel, and App is added to each of
    ''' its categories.
    ''' </summary>
    Private Sub ShowCategorySelector(App As App, CustomizeClassificationList As CustomizeCategory())
        ' IDs of the categories App holds on entry; the later steps compare categories by ID, not
        ' by reference.
        Dim heldCategoryIds = New HashSet(Of Guid)(App.CustomizeCategories.Select(Function(t) t.ID))
        Using CategorySelector As New FrmAppListCategorySelector(CustomizeClassificationList.Where(Function(category) Not heldCategoryIds.Contains(category.ID)).Select(Function(category) Tuple.Create(category.ID, category.LocalName, category.BackgroundImageFileName, False)).ToArray())
            If CategorySelector.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' GetChannel is called once here, with no retry loop.
                Dim ipcChannel = Channel.GetChannel
                ' Keyed by category ID; ToDictionary throws if the dialog returns the same ID
                ' twice.
                Dim checkedCategories = CategorySelector.SelectedCategories.ToDictionary(Of Guid)(Function(t) t.Item1)
                For Each category In App.CustomizeCategories
                    If checkedCategories.ContainsKey(category.ID) = False Then
                        category.RemoveApps(App.EnglishName)
                    End If
                Next
                ' Rebuilds App's category list. It first adds the listed categories whose ID it
                ' held on entry, in list order, and then the picked ones. A held category that is
                ' absent from CustomizeClassificationList is not put back.
                App.CustomizeCategories.Clear()
                App.CustomizeCategories.AddRange(CustomizeClassificationList.Where(Function(category) heldCategoryIds.Contains(category.ID)))
                ' With nothing picked, the custom category list is neither changed nor sent.
                If checkedCategories.Count > 0 Then
                    ' The listed category of each returned ID; a fresh CustomizeCategory is built
                    ' only from a (ID, name, image file) tuple the list lacks.
                    Dim selectedCategories = checkedCategories.Values.Select(Function(t) If(CustomizeClassificationList.FirstOrDefault(Function(category) category.ID = t.Item1), New CustomizeCategory(t.Item1, t.Item2, t.Item3))).ToArray
                    App.CustomizeCategories.AddRange(selectedCategories)
                    ' In the customize view the displayed list is updated too, and
                    ' CustomizeClassificationList is rebuilt from it, with OfType dropping the
                    ' built-in entries. In other views the picked categories are merged with
                    ' Union, which drops duplicates by the type's equality.
                    If ShowType = ShowTypes.Customize Then
                        Dim list = _ClassificationList.ToList
                        ' Inserts the categories it does not hold yet just before the last entry, so
                        ' with four entries they land at index 3 and the former last entry moves to
                        ' the end. The list must hold at least one entry or InsertRange throws.
                        list.InsertRange(list.Count - 1, selectedCategories.Where(Function(category) Not list.Contains(category)))
                        _ClassificationList = list.ToArray
                        CustomizeClassificationList = list.OfType(Of CustomizeCategory) _
                            .ToArray
                    Else
                        CustomizeClassificationList = CustomizeClassificationList.Union(selectedCategories).ToArray
                    End If
                    ' Sends the whole custom category list, using the array built in the branch
                    ' above, with each item converted to Channel.AppListCategory through CType.
                    ipcChannel.OnUpdateAppListCategories(
                        Process.GetCurrentProcess.Id,
                        Array.ConvertAll(Of CustomizeCategory, Channel.AppListCategory)(
                            CustomizeClassificationList,
                            Function(category As CustomizeCategory) CType(category, Channel.AppListCategory)))
                End If

                ' Sends the IDs of every category the app now belongs to, the held and the picked
                ' ones, identified by its English name. This runs even when nothing was picked.
                ipcChannel.OnUpdateAppCategories(
                       Process.GetCurrentProcess.Id,
                       App.EnglishName,
                       App.CustomizeCategories.Select(Function(t) t.ID).ToArray)

                ' Adds App, stamped with the current UTC time, to each of its categories that has
                ' no app with the same English name. The comparison is ordinal and case-sensitive.
                ' A category already holding the app is left as is, so picking the same categories
                ' again adds nothing twice.
                For Each category In App.CustomizeCategories

                    If category.Apps.Any(Function(held) String.Equals(held.EnglishName, App.EnglishName)) = False Then
                        category.AddApps(New Tuple(Of App, Date)(App, Date.UtcNow))
                    End If

                Next
                ' The app list and its scroll bar are repainted because the app's category
                ' membership changed.
                Invalidate(GetAppListPosition)
                Invalidate(GetAppListScrollBarPosition)
            End If
        End Using

    End Sub

#End Region

#Region "Event"

    ''' <summary>
    ''' The context-menu items and the tooltip are declared WithEvents, so handlers can bind to
    ''' their events through Handles clauses.
    ''' </summary>
    Private WithEvents CommandDeleteStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents InfoExecuteStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents InfoRunAsExecuteStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents InfoShareStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents InfoShortcutStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents InfoLanguagesStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents InfoSetAssociationsStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolTip As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' The two built-in categories; ReadOnly, so each is assigned only during construction. Both
    ''' loaders put them first, and the system loader removes equal entries from its reply.
    ''' </summary>
    Private ReadOnly RecentlyAppsCategory As RecentlyCategory
    Private ReadOnly AllAppsCategory As AllAppCategory
#End Region


End Class
