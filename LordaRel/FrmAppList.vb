' Drives the app grid on the form. Mouse, keyboard and touch-pan handlers work out which app is
' hovered or selected, scroll the list and invalidate the affected apps, while painting routines
' draw the scrollbar, its arrow buttons and the Delete, Share and Shortcut command buttons. The
' hovered app (MouseOnApp with MouseOnClassificationIndex) takes precedence over the selected app
' (_SelectedApp with _ActiveClassificationIndex) when deciding which command buttons appear and
' where, but the click handlers always act on the selected app. The handlers share
' _ClassificationList, an array of classifications each holding an Apps array laid out in
' ClassificationBase.Columns columns, and AppListScrollValue, the vertical offset in content
' pixels. Launching and shortcut creation build a path under the $Apps folder of
' _VirtualDiskLetter, and launches run on a separate thread.
Imports System.Threading
Imports Quasavel.Win32

Partial Public Class FrmAppList
    Inherits Form

#Region "AppList MouseMove"

    ''' <summary>
    ''' Updates hover state from the pointer position. The previously hovered app is found again
    ''' from _LastMousePosition rather than stored. It is repainted only when that point lay inside
    ''' the list and its app differs from the new one, so moving within one app repaints just that
    ''' app.
    ''' </summary>
    Private Sub AppListMouseMove(e As MouseEventArgs)
        If _ClassificationList Is Nothing Then Exit Sub
        Dim rectAppList As Rectangle = GetAppListPosition()

        Dim newMouseOnClassificationIndex As Integer
        Dim newMouseOnApp As App = GetAppByPoint(e.Location, , , newMouseOnClassificationIndex)
        SetMouseOnApp(newMouseOnApp, newMouseOnClassificationIndex)

        If rectAppList.Contains(_LastMousePosition) Then
            Dim classificationIndex As Integer
            Dim previousApp As App = GetAppByPoint(_LastMousePosition, , , classificationIndex)
            If Not ReferenceEquals(previousApp, MouseOnApp) Then Invalidate(previousApp, classificationIndex)
        End If

        If MouseOnApp IsNot Nothing Then
            Cursor = Cursors.Hand
            Invalidate(MouseOnApp, newMouseOnClassificationIndex)
            Select Case ShowType

                Case ShowTypes.Customize

                Case ShowTypes.All

            End Select
        End If
    End Sub

#End Region

#Region "AppList MouseUp"

    ''' <summary>
    ''' A click counts only when the press position (_MouseDownPosition) and the release position
    ''' resolve to the same App object. Two Nothing results also compare equal, so pressing and
    ''' releasing on empty space still reaches SetSelectedApp with Nothing.
    ''' </summary>
    Private Sub AppListMouseUp(e As MouseEventArgs)
        If _ClassificationList Is Nothing Then Exit Sub
        Dim rowIndex As Integer = -1
        Dim classificationIndex As Integer = -1
        Dim pressedApp As App = GetAppByPoint(_MouseDownPosition)
        ' rowIndex and classificationIndex start at -1 and are passed to GetAppByPoint for the
        ' release point; the scroll-into-view step below runs only if rowIndex comes back
        ' non-negative.
        Dim releasedApp As App = GetAppByPoint(e.Location, rowIndex, , classificationIndex)
        If Not ReferenceEquals(pressedApp, releasedApp) Then Exit Sub
        SetSelectedApp(releasedApp, classificationIndex)
        Select Case ShowType
            Case ShowTypes.Customize
            Case ShowTypes.All

        End Select
        If rowIndex >= 0 Then AppListScrollBarShowRow(rowIndex, classificationIndex)
        ' Right-clicking selects the app first and then opens its context menu for the same
        ' classification.
        If SelectedApp IsNot Nothing AndAlso e.Button = Windows.Forms.MouseButtons.Right Then ShowAppContextMenu(SelectedApp, classificationIndex)
    End Sub

#End Region

    ''' <summary>
    ''' Leaving the list clears hover with index -1, repaints the whole list area rather than a
    ''' single app, and hides any tooltip shown on the form.
    ''' </summary>
    Private Sub AppListMouseOut(e As EventArgs)
        If _ClassificationList Is Nothing Then Exit Sub
        SetMouseOnApp(Nothing, -1)

        Invalidate(GetAppListPosition())
        ToolTip.Hide(Me)
    End Sub

#Region "AppList KeyDown"

    ''' <summary>
    ''' Arrow-key navigation treats the classifications as one continuous grid. Apps sit in
    ''' row-major order, so moving up or down is a step of columnCount indexes. At the edge of a
    ''' classification the search continues in the nearest earlier or later classification for which
    ''' HasApp is true, skipping the others. Nothing changes when no such classification exists.
    ''' </summary>
    Private Sub AppListKeyDown(e As KeyEventArgs)
        If _ClassificationList Is Nothing OrElse _ActiveClassificationIndex < 0 Then Exit Sub
        Dim columnCount As Integer = ClassificationBase.Columns
        Dim currentApp As App = SelectedApp
        ' appIndex is the selected app's position in the active classification, or -1 when no app
        ' there is selected; Right then moves to index 0 of a non-empty classification.
        Dim appIndex As Integer = Array.FindIndex(_ClassificationList(_ActiveClassificationIndex).Apps, Function(a) a Is currentApp)
        Dim classificationIndex As Integer = _ActiveClassificationIndex
        Dim hasChanged As Boolean = False
        Select Case e.KeyCode
            Case Keys.Up
                If appIndex >= columnCount Then
                    appIndex -= columnCount
                    hasChanged = True
                Else
                    If classificationIndex > 0 Then
                        classificationIndex = Array.FindLastIndex(_ClassificationList, classificationIndex - 1, AddressOf HasApp)
                        If Not classificationIndex = -1 Then
                            ' Keeps the column when crossing upward. Example with 4 columns:
                            ' leaving index 2 (column 2) into a classification of 10 apps gives
                            ' last index 9, then Floor((9 - 2) / 4) * 4 + 2 = 6, the bottom app in
                            ' column 2. If that classification's last index is below the column,
                            ' e.g. 1, its last app is taken instead.
                            Dim groupIndex As Integer = appIndex Mod columnCount
                            appIndex = _ClassificationList(classificationIndex).Apps.Length - 1
                            If appIndex >= groupIndex Then appIndex = Math.Floor((appIndex - groupIndex) / columnCount) * columnCount + groupIndex
                            hasChanged = True
                        End If
                    End If
                End If
            Case Keys.Down
                If appIndex + columnCount < _ClassificationList(classificationIndex).Apps.Length Then
                    appIndex += columnCount
                    hasChanged = True
                Else
                    If classificationIndex < _ClassificationList.Length Then
                        classificationIndex = Array.FindIndex(_ClassificationList, classificationIndex + 1, AddressOf HasApp)
                        If Not classificationIndex = -1 Then
                            ' Entering the next classification lands on its first row in the same
                            ' column, clamped to its last app. Example with 4 columns: leaving
                            ' index 9 (column 1) into a classification of 3 apps gives min(2, 1) =
                            ' 1; with a single app it gives 0.
                            Dim groupIndex As Integer = appIndex Mod columnCount
                            appIndex = _ClassificationList(classificationIndex).Apps.Length - 1
                            If appIndex > groupIndex Then appIndex = groupIndex
                            hasChanged = True
                        End If
                    End If
                End If
            ' Left from the first app wraps to the last app of the previous classification that
            ' has apps; Right from the last app wraps to index 0 of the next one.
            Case Keys.Left
                If appIndex > 0 Then
                    appIndex -= 1
                    hasChanged = True
                Else
                    If classificationIndex > 0 Then
                        classificationIndex = Array.FindLastIndex(_ClassificationList, classificationIndex - 1, AddressOf HasApp)
                        If Not classificationIndex = -1 Then
                            appIndex = _ClassificationList(classificationIndex).Apps.Length - 1
                            hasChanged = True
                        End If
                    End If
                End If
            Case Keys.Right
                If appIndex < _ClassificationList(classificationIndex).Apps.Length - 1 Then
                    appIndex += 1
                    hasChanged = True
                Else
                    If classificationIndex < _ClassificationList.Length Then
                        classificationIndex = Array.FindIndex(_ClassificationList, classificationIndex + 1, AddressOf HasApp)
                        If Not classificationIndex = -1 Then
                            appIndex = 0
                            hasChanged = True
                        End If
                    End If
                End If
        End Select
        ' Hover is cleared so the command buttons follow the keyboard selection instead of a stale
        ' hover. Then the target row is scrolled into view, and only after that is the app
        ' selected. The row is appIndex divided by the column count, e.g. index 6 with 4 columns
        ' is row 1.
        If hasChanged Then
            SetMouseOnApp(Nothing, -1)
            AppListScrollBarShowRow(Math.Floor(appIndex / ClassificationBase.Columns), classificationIndex)
            SetSelectedApp(_ClassificationList(classificationIndex).Apps(appIndex), classificationIndex)
        End If
    End Sub

#End Region

#Region "AppList Execute"

    ''' <summary>
    ''' Starts the app's default executable. The waiting counter is incremented atomically and the
    ''' cursor switched to AppStarting before the launch. The process is started on a new thread so
    ''' the UI thread is not held by Helper.RunProcess, and Runas is forwarded to it.
    ''' </summary>
    Private Sub RunApp(App As App, Runas As Boolean)
        Interlocked.Increment(_WaitingAppRunningCount)
        Cursor = Cursors.AppStarting
        RecordRun(App)
        Dim thRun As New Thread(Sub()
                                    ' The path joins the drive letter, the $Apps folder,
                                    ' EnglishName and DefaultExecutePath with no separator between
                                    ' the last two, e.g. letter V, name Foo and path \foo.exe give
                                    ' V:\$Apps\Foo\foo.exe.
                                    Helper.RunProcess(String.Format("{0}:\$Apps\{1}{2}", _VirtualDiskLetter, App.EnglishName, App.DefaultExecutePath), RunAs:=Runas)
                                End Sub)
        thRun.Start()
    End Sub

    ''' <summary>
    ''' Chooses how to launch. With no shortcuts the default executable runs, with one that shortcut
    ''' runs directly, and with several a menu of them opens at ContextMenuPosition (screen
    ''' coordinates). The menu's Tag carries the App for the item handler. RunAs is always False on
    ''' this path.
    ''' </summary>
    Private Sub RunApp(App As App, ContextMenuPosition As Point)
        Select Case App.Shortcuts.Length
            Case 0
                RunApp(App, False)
            Case 1
                RunApp(App, App.Shortcuts(0), False)
            Case Else
                ' Items are cleared before each fill, since the same strip is reused for every
                ' app.
                ExecuteContextMenuStrip.Items.Clear()
                ExecuteContextMenuStrip.Items.AddRange(Array.ConvertAll(App.Shortcuts, AddressOf CreateShortCutItem))
                ExecuteContextMenuStrip.Tag = App
                ExecuteContextMenuStrip.Show(ContextMenuPosition)
        End Select
    End Sub

    ''' <summary>
    ''' Same launch sequence as the default-executable overload, but the path ends with
    ''' Shortcut.Path instead of DefaultExecutePath.
    ''' </summary>
    Private Sub RunApp(App As App, Shortcut As Quasavel.IPCCore.Channel.AppList.Shortcut, RunAs As Boolean)
        Interlocked.Increment(_WaitingAppRunningCount)
        Cursor = Cursors.AppStarting
        RecordRun(App)
        Dim thRun As New Thread(Sub()
                                    Helper.RunProcess(String.Format("{0}:\$Apps\{1}{2}", _VirtualDiskLetter, App.EnglishName, Shortcut.Path), RunAs:=RunAs)
                                End Sub)
        thRun.Start()
    End Sub

    ''' <summary>
    ''' Enter launches the selected app and anchors any shortcut menu near the lower left of its
    ''' cell: 5 px in and 25 px above its bottom edge, converted to screen coordinates. The Apps
    ''' (menu) key opens the app's context menu.
    ''' </summary>
    Private Sub AppListKeyUp(e As KeyEventArgs)
        If _ClassificationList Is Nothing OrElse SelectedApp Is Nothing Then Exit Sub
        Dim r As Rectangle
        Select Case e.KeyCode
            Case Keys.Enter
                r = GetAppPosition(SelectedApp, _ActiveClassificationIndex)
                RunApp(SelectedApp, PointToScreen(New Point(r.X + 5, r.Bottom - 25)))
            Case Keys.Apps
                ShowAppContextMenu(SelectedApp, _ActiveClassificationIndex)
        End Select
    End Sub

    ''' <summary>
    ''' Launches the selected app, not necessarily the one under the pointer, using the same menu
    ''' anchor as the Enter key.
    ''' </summary>
    Private Sub AppListDoubleClick(e As EventArgs)
        If _ClassificationList Is Nothing OrElse SelectedApp Is Nothing Then Exit Sub
        Dim r As Rectangle = GetAppPosition(SelectedApp, _ActiveClassificationIndex)
        RunApp(SelectedApp, PointToScreen(New Point(r.X + 5, r.Bottom - 25)))
    End Sub

#End Region

#Region "AppList ScrollUp"

    ''' <summary>
    ''' Fixed 13x13 up-arrow box 40 px from the right edge at y 160, one pixel inside the top of the
    ''' scrollbar at y 159.
    ''' </summary>
    Private Function GetAppListScrollUpPosition() As Rectangle
        Return New Rectangle(ClientRectangle.Width - 40, 160, 13, 13)
    End Function

    ''' <summary>
    ''' The arrow uses the hover image whenever the pointer is anywhere over the scrollbar, not just
    ''' over the arrow. It uses the pressed image only while the left button is down over the arrow
    ''' itself. Pointer and button state are read live at paint time.
    ''' </summary>
    Private Sub DrawAppListScrollUp(g As Graphics, Position As Rectangle, ClipRectangle As Rectangle)
        Dim rectScrollBar As Rectangle = GetAppListScrollBarPosition()
        Dim pt As Point = PointToClient(MousePosition)
        If rectScrollBar.Contains(pt) Then
            If Position.Contains(pt) AndAlso MouseButtons = Windows.Forms.MouseButtons.Left Then
                g.DrawImage(ScrollUpMouseDown, Position)
            Else
                g.DrawImage(ScrollUpMouseOn, Position)
            End If
        Else
            g.DrawImage(ScrollUp, Position)
        End If
    End Sub

    ''' <summary>
    ''' Scrolls up by 100 content pixels and repaints the list; no range check is made here.
    ''' </summary>
    Private Sub AppListScrollUpMouseDown(e As MouseEventArgs)
        If _ClassificationList Is Nothing Then Exit Sub
        AppListScrollValue -= 100
        Invalidate(GetAppListPosition())
    End Sub

#End Region

#Region "AppList ScrollBar"

    ''' <summary>
    ''' The track sits 43 px from the right, is 20 px wide, starts at y 159 and is 356 px shorter
    ''' than the client area, so a 656 px tall client gives a 300 px track.
    ''' </summary>
    Private Function GetAppListScrollBarPosition() As Rectangle
        Return New Rectangle(ClientRectangle.Width - 43, 159, 20, ClientRectangle.Height - 356)
    End Function

    Private Sub DrawAppListScrollBar(g As Graphics, Position As Rectangle, ClipRectangle As Rectangle)
        Using TrackBrush As New SolidBrush(Color.FromArgb(89, 87, 87)), FillBrush As New SolidBrush(Color.FromArgb(220, 221, 221))
            ' Draws a dark strip 6 px narrower than the track, then a light fill one pixel inside
            ' it, leaving a 1 px dark border.
            g.FillRectangle(TrackBrush, Position.X + 3, Position.Y, Position.Width - 6, Position.Height)
            g.FillRectangle(FillBrush, Position.X + 4, Position.Y + 1, Position.Width - 8, Position.Height - 2)
        End Using

        If IsLogin Then
            Dim appListScrollHeight As Integer = GetAppListScrollHeight()
            ' The thumb is drawn only when logged in and there is something to scroll; a zero
            ' scroll height would otherwise divide by zero in the position formula.
            If appListScrollHeight > 0 Then
                Dim pt As Point = PointToClient(MousePosition)
                ' The thumb's top is 14 px below the track top, clearing the up arrow, plus the
                ' fraction AppListScrollValue / GetAppListScrollHeight of the track left after the
                ' thumb and both 14 px arrow areas. Example: track 300, thumb 40, scroll height
                ' 1000 and value 500 give Ceiling(232 / 1000 * 500) = 116, so the thumb starts 130
                ' px below the track top.
                Dim rectAppListScroll As New Rectangle(Position.X, Position.Y + 14 + Math.Ceiling((Position.Height - ScrollBar.Height - 28) / appListScrollHeight * AppListScrollValue), ScrollBar.Width, ScrollBar.Height)
                If Position.Contains(pt) Then
                    If MouseButtons = Windows.Forms.MouseButtons.Left Then
                        g.DrawImage(ScrollBarMouseDown, rectAppListScroll)
                    Else
                        g.DrawImage(ScrollBarMouseOn, rectAppListScroll)
                    End If
                Else
                    g.DrawImage(ScrollBar, rectAppListScroll)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Touch pan converts the pan point to client coordinates and shifts AppListScrollValue so
    ''' that, in this handler's position formula, the thumb's top moves to 14 px above the finger.
    ''' The pixel gap is scaled to content units by GetAppListScrollHeight over the free track
    ''' (track minus thumb). Example: free track 260, scroll height 1000, finger 26 px below the
    ''' thumb top gives delta (-26 + 14) * 1000 / 260 ≈ -46, so the value grows by 46.
    ''' </summary>
    Private Sub AppListScrollBarPan(e As Win32.GestureHelper.PanEventArgs)
        Dim rectAppListScrollBar As Rectangle = GetAppListScrollBarPosition()
        Dim appListScrollHeight As Integer = GetAppListScrollHeight()
        If appListScrollHeight = 0 Then Exit Sub
        Dim y As Integer = rectAppListScrollBar.Y + Math.Ceiling((rectAppListScrollBar.Height - ScrollBar.Height) / appListScrollHeight * AppListScrollValue)
        Dim pt As Point = PointToClient(e.Point)
        Dim delta As Integer = (y - pt.Y + 14) * appListScrollHeight / (rectAppListScrollBar.Height - ScrollBar.Height)
        AppListScrollValue -= delta
        Invalidate(GetAppListPosition())
    End Sub

    ''' <summary>
    ''' The distance from the thumb top to the click is scaled to content units. More than 180 units
    ''' above the thumb pages up by 180, far enough below pages down by 180, otherwise the thumb
    ''' centres on the click. Example with track top 159, height 300, thumb 40, scroll height 1000
    ''' and value 500: the thumb top is 289. A click at y 300 gives delta ≈ -42, so the value
    ''' becomes (300 - 20 - 159) * 1000 / 260 ≈ 465. A click at y 200 gives delta ≈ 342, so the
    ''' value drops to 320.
    ''' </summary>
    Private Sub AppListScrollBarMouseDown(e As MouseEventArgs)
        Dim rectAppListScrollBar As Rectangle = GetAppListScrollBarPosition()
        Dim appListScrollHeight As Integer = GetAppListScrollHeight()
        If appListScrollHeight = 0 Then Exit Sub
        Dim y As Integer = rectAppListScrollBar.Y + Math.Ceiling((rectAppListScrollBar.Height - ScrollBar.Height) / appListScrollHeight * AppListScrollValue)
        Dim delta As Integer = (y - e.Y) * appListScrollHeight / (rectAppListScrollBar.Height - ScrollBar.Height)
        If delta > 180 Then
            AppListScrollValue -= 180
        ElseIf delta < -180 - ScrollBar.Height Then
            AppListScrollValue += 180
        Else
            AppListScrollValue = (e.Y - ScrollBar.Height / 2 - rectAppListScrollBar.Y) * appListScrollHeight / (rectAppListScrollBar.Height - ScrollBar.Height)
        End If
        Invalidate(GetAppListPosition())
    End Sub

    ''' <summary>
    ''' Scrolls the minimum needed to show a row; ClassificationIndex must index
    ''' _ClassificationList. The row's content y is the summed heights of all earlier
    ''' classifications, plus 50 when this one has a bar, plus Row rows. Example: earlier heights
    ''' 300 and 200, a bar, and row 2 of height 100 give y 750. With a 400 px list at value 200, the
    ''' row's bottom at 850 is past 600, so the value becomes 450. A row above the view is aligned
    ''' to the top instead.
    ''' </summary>
    Private Sub AppListScrollBarShowRow(Row As Integer, ClassificationIndex As Integer)
        Dim y As Integer = 0
        For i = 0 To ClassificationIndex - 1
            y += _ClassificationList(i).Height
        Next
        Dim classification As ClassificationBase = _ClassificationList(ClassificationIndex)
        y += If(classification.HasBar, 50, 0) + Row * classification.RowHeight
        If AppListScrollValue > y Then
            AppListScrollValue = y
        ElseIf AppListScrollValue + GetAppListPosition.Height <= y + classification.RowHeight Then
            AppListScrollValue = y + classification.RowHeight - GetAppListPosition.Height
        End If
    End Sub

#End Region

#Region "AppList ScrollDown"

    ''' <summary>
    ''' 14x14 down-arrow box, 40 px from the right and 211 px above the client bottom; like the up
    ''' arrow it lights up while the pointer is over the scrollbar.
    ''' </summary>
    Private Function GetAppListScrollDownPosition() As Rectangle
        Return New Rectangle(ClientRectangle.Width - 40, ClientRectangle.Height - 211, 14, 14)
    End Function

    Private Sub DrawAppListScrollDown(g As Graphics, Position As Rectangle, ClipRectangle As Rectangle)
        Dim rectScrollBar As Rectangle = GetAppListScrollBarPosition()
        Dim pt As Point = PointToClient(MousePosition)
        If rectScrollBar.Contains(pt) Then
            If Position.Contains(pt) AndAlso MouseButtons = Windows.Forms.MouseButtons.Left Then
                g.DrawImage(ScrollDownMouseDown, Position)
            Else
                g.DrawImage(ScrollDownMouseOn, Position)
            End If
        Else
            g.DrawImage(ScrollDown, Position)
        End If
    End Sub

    ''' <summary>
    ''' Scrolls down by 100 content pixels, mirroring the up arrow.
    ''' </summary>
    Private Sub AppListScrollDownMouseDown(e As MouseEventArgs)
        If _ClassificationList Is Nothing Then Exit Sub
        AppListScrollValue += 100
        Invalidate(GetAppListPosition())
    End Sub

#End Region

#Region "Command DeleteButton"

    ''' <summary>
    ''' Delete takes the rightmost command-bar slot, 370 px right of the bar's left edge and 80 px
    ''' wide, to the right of Share at 290.
    ''' </summary>
    Private Function GetCommandDeleteButtonPosition() As Rectangle
        ' The hovered app decides visibility when there is one; otherwise the selected app does.
        ' With neither, the button is hidden.
        Dim currentApp As App = If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, _SelectedApp, MouseOnApp)
        If currentApp IsNot Nothing Then
            Select Case ShowType
                Case ShowTypes.Customize
                    ' Delete is offered only in Customize view and only for a CustomizeCategory
                    ' (not Recently used or All). That is the active classification when nothing is
                    ' hovered, otherwise the hovered one. Rectangle.Empty hides the button.
                    If TypeOf _ClassificationList(If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, _ActiveClassificationIndex, MouseOnClassificationIndex)) Is CustomizeCategory Then
                        Dim rectCommandBar As Rectangle = GetCommandBarPosition()
                        Return New Rectangle(rectCommandBar.Left + 50 + 320, rectCommandBar.Y, 80, rectCommandBar.Height)
                    End If
                    Return Rectangle.Empty
                Case ShowTypes.All
                    Return Rectangle.Empty
            End Select
        Else
            Return Rectangle.Empty
        End If
    End Function

    ''' <summary>
    ''' Paints the button clipped to its slot. The icon is centred horizontally and within a 40 px
    ''' band starting 20 - _CommandBarTop below the slot's top, and the label sits in a 20 px band
    ''' beneath it. Icon and label share that offset, so they move together when _CommandBarTop
    ''' changes. The caller's clip is saved and restored, and the saved Region is disposed, since
    ''' Graphics.Clip returns a copy.
    ''' </summary>
    Private Sub DrawCommandDeleteButton(g As Graphics, Position As Rectangle, ClipRectangle As Rectangle)
        Dim currentApp As App = If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, _SelectedApp, MouseOnApp)
        If currentApp Is Nothing Then Exit Sub
        Dim oldClip As Region = g.Clip
        g.SetClip(Position)
        Dim rectButton As New Rectangle(Position.Left + GetCenter(Position.Width, CommandDeleteButton.Width), Position.Top + 20 - _CommandBarTop + GetCenter(40, CommandDeleteButton.Height), CommandDeleteButton.Width, CommandDeleteButton.Height)
        Dim pt As Point = PointToClient(MousePosition)
        If Position.Contains(pt) Then
            If MouseButtons = Windows.Forms.MouseButtons.Left Then
                g.DrawImage(CommandDeleteButtonMouseDown, rectButton)
            Else
                g.DrawImage(CommandDeleteButtonMouseOn, rectButton)
            End If
        Else
            g.DrawImage(CommandDeleteButton, rectButton)
        End If
        Using LabelFont As New Font(TextFont, 9.0F, FontStyle.Regular, GraphicsUnit.Point)
            ' PreserveGraphicsClipping keeps TextRenderer inside the clip set above, so the label
            ' cannot spill out of the slot.
            TextRenderer.DrawText(g, My.Resources.UI.DeleteButton, LabelFont, New Rectangle(Position.Left, Position.Top + 20 - _CommandBarTop + 40, Position.Width, 20), Color.FromArgb(121, 106, 86), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.PreserveGraphicsClipping)
        End Using
        g.Clip = oldClip
        oldClip.Dispose()
    End Sub

    Private Sub CommandDeleteButtonClick(e As EventArgs)
        ' Acts on the selected app in the active classification, not on the hovered one, even
        ' though the button's visibility follows hover.
        If [Module].MsgBox(My.Resources.UI.ConfirmDelete, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Dim currentApp As App = _SelectedApp
            If currentApp IsNot Nothing Then
                _ClassificationList(_ActiveClassificationIndex).RemoveApps(currentApp)
                ' CType throws InvalidCastException if the active classification is not a
                ' CustomizeCategory. The button is only offered in Customize view on a
                ' CustomizeCategory.
                currentApp.CustomizeCategories.Remove(CType(_ClassificationList(_ActiveClassificationIndex), CustomizeCategory))
                ' Sends the app's remaining category ids to the IPC channel together with this
                ' process id, then repaints the list; GetCustomizeCategoryId maps each category to
                ' its Guid.
                Dim channel As Quasavel.IPCCore.Channel = Quasavel.IPCCore.Channel.GetChannel()
                channel.OnUpdateAppCategories(Process.GetCurrentProcess().Id, currentApp.EnglishName, currentApp.CustomizeCategories.ConvertAll(Of Guid)(AddressOf GetCustomizeCategoryId).ToArray())
                Invalidate(GetAppListPosition())
            End If
        End If
    End Sub

#End Region

#Region "Command ShareButton"

    ''' <summary>
    ''' In Customize on any classification but index 0, Share is 80 px wide at 290 px, leaving 370
    ''' for Delete. On index 0 it widens to 100 px at 350, and in All it is 80 px at 350. The
    ''' condition uses the hovered classification when an app is hovered and the active one
    ''' otherwise.
    ''' </summary>
    Private Function GetCommandShareButtonPosition() As Rectangle
        Dim currentApp As App = If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, _SelectedApp, MouseOnApp)
        If currentApp IsNot Nothing Then
            Dim rectCommandBar As Rectangle = GetCommandBarPosition()
            Select Case ShowType
                Case ShowTypes.Customize
                    If ((MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing) AndAlso _ActiveClassificationIndex <> 0) OrElse (MouseOnClassificationIndex <> -1 AndAlso MouseOnApp IsNot Nothing AndAlso MouseOnClassificationIndex <> 0) Then
                        Return New Rectangle(rectCommandBar.Left + 50 + 240, rectCommandBar.Y, 80, rectCommandBar.Height)
                    End If
                    Return New Rectangle(rectCommandBar.Left + 50 + 300, rectCommandBar.Y, 100, rectCommandBar.Height)
                Case ShowTypes.All
                    Return New Rectangle(rectCommandBar.Left + 50 + 300, rectCommandBar.Y, 80, rectCommandBar.Height)
            End Select
        Else
            Return Rectangle.Empty
        End If
    End Function

    ''' <summary>
    ''' Same clip, icon and label layout as the Delete button.
    ''' </summary>
    Private Sub DrawCommandShareButton(g As Graphics, Position As Rectangle, ClipRectangle As Rectangle)
        Dim currentApp As App = If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, _SelectedApp, MouseOnApp)
        If currentApp Is Nothing Then Exit Sub
        Dim oldClip As Region = g.Clip
        g.SetClip(Position)
        Dim rectButton As New Rectangle(Position.Left + GetCenter(Position.Width, CommandShareButton.Width), Position.Top + 20 - _CommandBarTop + GetCenter(40, CommandShareButton.Height), CommandShareButton.Width, CommandShareButton.Height)
        Dim pt As Point = PointToClient(MousePosition)
        If Position.Contains(pt) Then
            If MouseButtons = Windows.Forms.MouseButtons.Left Then
                g.DrawImage(CommandShareButtonMouseDown, rectButton)
            Else
                g.DrawImage(CommandShareButtonMouseOn, rectButton)
            End If
        Else
            g.DrawImage(CommandShareButton, rectButton)
        End If
        Using LabelFont As New Font(TextFont, 9.0F, FontStyle.Regular, GraphicsUnit.Point)
            TextRenderer.DrawText(g, My.Resources.UI.ShareButton, LabelFont, New Rectangle(Position.Left, Position.Top + 20 - _CommandBarTop + 40, Position.Width, 20), Color.FromArgb(121, 106, 86), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.PreserveGraphicsClipping)
        End Using
        g.Clip = oldClip
        oldClip.Dispose()
    End Sub

    ''' <summary>
    ''' The share menu is filled from _ShareList only on the first click and reused afterwards, one
    ''' item per tuple via CreateShareItem. Tag carries the selected app, and the menu opens 8 px
    ''' above the button's lower-left corner, in screen coordinates.
    ''' </summary>
    Private Sub CommandShareButtonClick(e As EventArgs)
        Dim currentApp As App = _SelectedApp
        If currentApp Is Nothing Then Exit Sub
        If ShareContextMenuStrip.Items.Count = 0 Then
            ShareContextMenuStrip.Items.AddRange(Array.ConvertAll(Of Tuple(Of String, String, Bitmap), ToolStripItem)(_ShareList, AddressOf CreateShareItem))
        End If
        ShareContextMenuStrip.Tag = currentApp
        Dim rectButton As Rectangle = GetCommandShareButtonPosition()
        ShareContextMenuStrip.Show(PointToScreen(New Point(rectButton.X, rectButton.Bottom - 8)))
    End Sub

#End Region

#Region "Command ShortcutButton"

    ''' <summary>
    ''' Shortcut sits left of Share. It is 80 px wide at 210 px in Customize on any classification
    ''' other than index 0; otherwise it is 100 px at 250, the same as the All layout.
    ''' </summary>
    Private Function GetCommandShortcutButtonPosition() As Rectangle
        Dim currentApp As App = If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, _SelectedApp, MouseOnApp)
        If currentApp IsNot Nothing Then
            Dim rectCommandBar As Rectangle = GetCommandBarPosition()
            Select Case ShowType
                Case ShowTypes.Customize
                    If ((MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing) AndAlso _ActiveClassificationIndex <> 0) OrElse (MouseOnClassificationIndex <> -1 AndAlso MouseOnApp IsNot Nothing AndAlso MouseOnClassificationIndex <> 0) Then
                        Return New Rectangle(rectCommandBar.Left + 50 + 160, rectCommandBar.Y, 80, rectCommandBar.Height)
                    End If
                    Return New Rectangle(rectCommandBar.Left + 50 + 200, rectCommandBar.Y, 100, rectCommandBar.Height)
                Case ShowTypes.All
                    Return New Rectangle(rectCommandBar.Left + 50 + 200, rectCommandBar.Y, 100, rectCommandBar.Height)
            End Select
        Else
            Return Rectangle.Empty
        End If
    End Function

    ''' <summary>
    ''' Same clip, icon and label layout as the Delete button.
    ''' </summary>
    Private Sub DrawCommandShortcutButton(g As Graphics, Position As Rectangle, ClipRectangle As Rectangle)
        Dim currentApp As App = If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, _SelectedApp, MouseOnApp)
        If currentApp Is Nothing Then Exit Sub
        Dim oldClip As Region = g.Clip
        g.SetClip(Position)
        Dim rectButton As New Rectangle(Position.Left + GetCenter(Position.Width, CommandShortcutButton.Width), Position.Top + 20 - _CommandBarTop + GetCenter(40, CommandShortcutButton.Height), CommandShortcutButton.Width, CommandShortcutButton.Height)
        Dim pt As Point = PointToClient(MousePosition)
        If Position.Contains(pt) Then
            If MouseButtons = Windows.Forms.MouseButtons.Left Then
                g.DrawImage(CommandShortcutButtonMouseDown, rectButton)
            Else
                g.DrawImage(CommandShortcutButtonMouseOn, rectButton)
            End If
        Else
            g.DrawImage(CommandShortcutButton, rectButton)
        End If
        Using LabelFont As New Font(TextFont, 9.0F, FontStyle.Regular, GraphicsUnit.Point)
            TextRenderer.DrawText(g, My.Resources.UI.ShortcutButton, LabelFont, New Rectangle(Position.Left, Position.Top + 20 - _CommandBarTop + 40, Position.Width, 20), Color.FromArgb(121, 106, 86), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.PreserveGraphicsClipping)
        End Using
        g.Clip = oldClip
        oldClip.Dispose()
    End Sub

    ''' <summary>
    ''' Branches on the shortcut count like launching does. With none, a shortcut to the default
    ''' executable is saved; with one, the user goes straight to choosing a location; with several,
    ''' a menu of them opens below the button with the app in Tag.
    ''' </summary>
    Private Sub CommandShortcutButtonClick(e As EventArgs)
        Dim currentApp As App = _SelectedApp
        If currentApp Is Nothing Then Exit Sub
        Select Case currentApp.Shortcuts.Length
            Case 0
                CreateShortCut(currentApp)
            Case 1
                CreateShortCut(currentApp, currentApp.Shortcuts(0))
            Case Else
                ShortCutContextMenuStrip.Items.Clear()
                ShortCutContextMenuStrip.Items.AddRange(Array.ConvertAll(Of Quasavel.IPCCore.Channel.AppList.Shortcut, ToolStripItem)(currentApp.Shortcuts, AddressOf CreateShortcutMenuItem))
                ShortCutContextMenuStrip.Tag = currentApp
                Dim rectButton As Rectangle = GetCommandShortcutButtonPosition()
                ShortCutContextMenuStrip.Show(PointToScreen(New Point(rectButton.X, rectButton.Bottom)))
        End Select
    End Sub

    ''' <summary>
    ''' Stores the app and shortcut as a tuple in the location menu's Tag for its item handler, then
    ''' opens that menu below the Shortcut button.
    ''' </summary>
    Private Sub CreateShortCut(App As App, Shortcut As Quasavel.IPCCore.Channel.AppList.Shortcut)
        ShortCutLocationContextMenuStrip.Tag = New Tuple(Of FrmAppList.App, Quasavel.IPCCore.Channel.AppList.Shortcut)(App, Shortcut)
        Dim rectButton As Rectangle = GetCommandShortcutButtonPosition()
        ShortCutLocationContextMenuStrip.Show(PointToScreen(New Point(rectButton.X, rectButton.Bottom)))
    End Sub

    ''' <summary>
    ''' Asks for a folder and writes a .lnk named after App.Name there. An existing file of that
    ''' name is deleted only after the user confirms; choosing No keeps it and creates nothing. The
    ''' target is the same $Apps path as the default launch, and the target's folder becomes the
    ''' working directory.
    ''' </summary>
    Private Sub CreateShortCut(App As App)
        If SaveShortcutDialog.ShowDialog() = DialogResult.OK Then
            Dim targetPath As String
            Dim shortcutPath As String = String.Format("{0}\{1}.lnk", SaveShortcutDialog.SelectedPath, App.Name)
            If IO.File.Exists(shortcutPath) Then
                If [Module].MsgBox(String.Format(My.Resources.UI.ShortcutExisted, IO.Path.GetFileName(shortcutPath)), MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
                IO.File.Delete(shortcutPath)
            End If
            targetPath = String.Format("{0}:\$Apps\{1}{2}", _VirtualDiskLetter, App.EnglishName, App.DefaultExecutePath)
            Helper.CreateShortCut(shortcutPath, targetPath, String.Empty, IO.Path.GetDirectoryName(targetPath), Nothing, 0)
        End If
    End Sub

#End Region

End Class
