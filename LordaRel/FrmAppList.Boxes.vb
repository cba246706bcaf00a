Imports Quasavel.Win32

Partial Public Class FrmAppList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The height of one row of the classification list.
    ''' </summary>
    Private Const ClassificationItemHeight As Integer = 36
    ''' <summary>
    ''' The narrowest app tile; the app list holds as many columns as fit.
    ''' </summary>
    Private Const MinimumColumnWidth As Integer = 110

#Region "Helpers"

    Private ReadOnly Property TextFont As FontFamily
        Get
            Return Font.FontFamily
        End Get
    End Property

    ''' <summary>
    ''' The offset that centres Size in Total: GetCenter(100, 40) = 30.
    ''' </summary>
    Private Shared Function GetCenter(ByVal Total As Integer, ByVal Size As Integer) As Integer
        Return (Total - Size) \ 2
    End Function

    ''' <summary>
    ''' Repaints one app's tile; nothing when App is Nothing or the index names no classification.
    ''' </summary>
    Private Overloads Sub Invalidate(ByVal App As App, ByVal ClassificationIndex As Integer)
        If App Is Nothing OrElse _ClassificationList Is Nothing OrElse ClassificationIndex < 0 OrElse ClassificationIndex >= _ClassificationList.Length Then Return
        Invalidate(Rectangle.Intersect(GetAppPosition(App, ClassificationIndex), GetAppListPosition()))
    End Sub

    ''' <summary>
    ''' Draws the window's frame for its current size into the bitmap painted under the boxes.
    ''' </summary>
    Private Sub CreateBitmap()
        Dim Size = ClientSize
        If Size.Width <= 0 OrElse Size.Height <= 0 Then Return
        Dim Result As New Bitmap(Size.Width, Size.Height)
        Using g = Graphics.FromImage(Result)
            g.Clear(BackColor)
            Using HeaderBrush As New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, Size.Width, 110), Color.FromArgb(89, 87, 87), Color.FromArgb(62, 58, 57), 90.0F)
                g.FillRectangle(HeaderBrush, 0, 0, Size.Width, 110)
            End Using
            Dim rectClassification = GetClassificationListPosition()
            Using PanelBrush As New SolidBrush(Color.FromArgb(247, 246, 242))
                g.FillRectangle(PanelBrush, rectClassification.X, 159, rectClassification.Width, Size.Height - 356)
            End Using
            Using LinePen As New Pen(Color.FromArgb(220, 221, 221))
                g.DrawLine(LinePen, GetAppListPosition().X, 152, Size.Width - 23, 152)
                g.DrawRectangle(LinePen, 0, 0, Size.Width - 1, Size.Height - 1)
            End Using
        End Using
        Dim OldBitmap = _Background
        _Background = Result
        If OldBitmap IsNot Nothing Then OldBitmap.Dispose()
    End Sub

    ''' <summary>
    ''' Draws Text in the window's font; Bold marks the current item.
    ''' </summary>
    Private Sub DrawText(ByVal g As Graphics, ByVal Text As String, ByVal Size As Single, ByVal Bold As Boolean, ByVal Position As Rectangle, ByVal Color As Color, ByVal Flags As TextFormatFlags)
        Using TextFontObject As New Font(TextFont, Size, If(Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point)
            TextRenderer.DrawText(g, Text, TextFontObject, Position, Color, Flags Or TextFormatFlags.PreserveGraphicsClipping)
        End Using
    End Sub

    Private Function MeasureText(ByVal Text As String, ByVal Size As Single) As Size
        Using TextFontObject As New Font(TextFont, Size, FontStyle.Bold, GraphicsUnit.Point)
            Return TextRenderer.MeasureText(Text, TextFontObject)
        End Using
    End Function

#End Region

#Region "Header"

    Private Function GetLogoPosition() As Rectangle
        Return New Rectangle(16, 14, Logo.Width, Logo.Height)
    End Function

    Private Sub DrawLogo(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        g.DrawImage(Logo, Position)
    End Sub

    Private Function GetBannerPosition() As Rectangle
        Return New Rectangle(GetLogoPosition().Right + 20, 14, Banner.Width, Banner.Height)
    End Function

    Private Sub DrawBanner(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        g.DrawImage(Banner, Position)
    End Sub

    ''' <summary>
    ''' Left of the control box, right aligned.
    ''' </summary>
    Private Function GetLoginNamePosition() As Rectangle
        Return New Rectangle(ClientRectangle.Width - 350, 6, 270, 22)
    End Function

    Private Sub DrawLoginName(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        If IsLogin Then DrawText(g, LoginAccount, 9.0F, False, Position, Color.White, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
    End Sub

    ''' <summary>
    ''' Minimize in the left half, close in the right half of the top-right corner.
    ''' </summary>
    Private Function GetControlBoxPosition() As Rectangle
        Return New Rectangle(ClientRectangle.Width - 70, 0, 70, 30)
    End Function

    ''' <summary>
    ''' A dash and a cross in white, on a lighter ground under the pointer (red for close).
    ''' </summary>
    Private Sub DrawControlBox(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        Dim rectMinimize As New Rectangle(Position.X, Position.Y, Position.Width \ 2, Position.Height)
        Dim rectClose As New Rectangle(rectMinimize.Right, Position.Y, Position.Width - rectMinimize.Width, Position.Height)
        Dim pt As Point = PointToClient(MousePosition)
        If rectMinimize.Contains(pt) Then g.FillRectangle(New SolidBrush(Color.FromArgb(120, 118, 118)), rectMinimize)
        If rectClose.Contains(pt) Then g.FillRectangle(New SolidBrush(Color.FromArgb(232, 17, 35)), rectClose)
        Using GlyphPen As New Pen(Color.White, 2.0F)
            Dim Center As New Point(rectMinimize.X + rectMinimize.Width \ 2, rectMinimize.Y + rectMinimize.Height \ 2)
            g.DrawLine(GlyphPen, Center.X - 6, Center.Y + 4, Center.X + 6, Center.Y + 4)
            Center = New Point(rectClose.X + rectClose.Width \ 2, rectClose.Y + rectClose.Height \ 2)
            g.DrawLine(GlyphPen, Center.X - 5, Center.Y - 5, Center.X + 5, Center.Y + 5)
            g.DrawLine(GlyphPen, Center.X - 5, Center.Y + 5, Center.X + 5, Center.Y - 5)
        End Using
    End Sub

    Private Sub ControlBoxClick(ByVal e As EventArgs)
        Dim Position = GetControlBoxPosition()
        If _MouseDownPosition.X < Position.X + Position.Width \ 2 Then
            WindowState = FormWindowState.Minimized
        Else
            Close()
        End If
    End Sub

    Private Function GetSearchBarPosition() As Rectangle
        Return New Rectangle(ClientRectangle.Width - 290, 60, 240, 30)
    End Function

    Private Sub DrawSearchBar(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        g.FillRectangle(New SolidBrush(SearchTextBox.BackColor), Position)
        g.DrawRectangle(New Pen(If(Position.Contains(PointToClient(MousePosition)) OrElse SearchTextBox.Focused, Color.FromArgb(255, 170, 0), Color.FromArgb(160, 160, 160))), Position.X, Position.Y, Position.Width - 1, Position.Height - 1)
        g.DrawImage(SearchIcon, Position.Right - 4 - SearchIcon.Width, Position.Y + GetCenter(Position.Height, SearchIcon.Height), SearchIcon.Width, SearchIcon.Height)
    End Sub

    ''' <summary>
    ''' The text box fills the bar but for the icon on its right.
    ''' </summary>
    Private Function GetSearchTextBoxPosition() As Rectangle
        Dim Position = GetSearchBarPosition()
        Return New Rectangle(Position.X + 6, Position.Y + GetCenter(Position.Height, SearchTextBox.Height), Position.Width - 14 - SearchIcon.Width, SearchTextBox.Height)
    End Function

    Private Sub SearchBarMouseMove(ByVal e As MouseEventArgs)
        If GetSearchTextBoxPosition().Contains(e.Location) Then Cursor = Cursors.IBeam
    End Sub

    Private Sub SearchBarClick(ByVal e As EventArgs)
        SearchTextBox.Focus()
    End Sub

    Private Sub SearchTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SearchTextBox.TextChanged
        SearchText = SearchTextBox.Text
    End Sub

#End Region

#Region "Views, sort and setting"

    Private Function GetAppListTextPosition() As Rectangle
        Dim TextSize = MeasureText(My.Resources.UI.AppList, 11.0F)
        Return New Rectangle(GetAppListPosition().X, 118, TextSize.Width, 32)
    End Function

    Private Sub DrawAppListText(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        DrawViewText(g, Position, My.Resources.UI.AppList, ShowType = ShowTypes.All)
    End Sub

    Private Sub AppListTextClick(ByVal e As EventArgs)
        ShowType = ShowTypes.All
    End Sub

    Private Function GetPersonalizeAppListTextPosition() As Rectangle
        Dim TextSize = MeasureText(My.Resources.UI.PersonalizeAppList, 11.0F)
        Return New Rectangle(GetAppListTextPosition().Right + 24, 118, TextSize.Width, 32)
    End Function

    Private Sub DrawPersonalizeAppListText(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        DrawViewText(g, Position, My.Resources.UI.PersonalizeAppList, ShowType = ShowTypes.Customize)
    End Sub

    Private Sub PersonalizeAppListTextClick(ByVal e As EventArgs)
        ShowType = ShowTypes.Customize
    End Sub

    ''' <summary>
    ''' The current view's text is bold over an orange underline; the others underline on hover.
    ''' </summary>
    Private Sub DrawViewText(ByVal g As Graphics, ByVal Position As Rectangle, ByVal Text As String, ByVal IsCurrent As Boolean)
        DrawText(g, Text, 11.0F, IsCurrent, Position, Color.FromArgb(62, 58, 57), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding)
        If IsCurrent Then
            g.FillRectangle(New SolidBrush(Color.FromArgb(255, 170, 0)), Position.X, Position.Bottom - 3, Position.Width, 3)
        ElseIf Position.Contains(PointToClient(MousePosition)) Then
            g.FillRectangle(New SolidBrush(Color.FromArgb(160, 160, 160)), Position.X, Position.Bottom - 2, Position.Width, 1)
        End If
    End Sub

    ''' <summary>
    ''' Right aligned with the app list's scroll bar.
    ''' </summary>
    Private Function GetSortDropDownListPosition() As Rectangle
        Return New Rectangle(ClientRectangle.Width - 23 - 150, 122, 150, 26)
    End Function

    Private Sub DrawSortDropDownList(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        Dim SortNames = ClassificationBase.SortNames
        Dim IsMouseOn = Position.Contains(PointToClient(MousePosition))
        g.FillRectangle(If(IsMouseOn, New SolidBrush(Color.FromArgb(247, 246, 242)), Brushes.White), Position)
        g.DrawRectangle(New Pen(Color.FromArgb(160, 160, 160)), Position.X, Position.Y, Position.Width - 1, Position.Height - 1)
        If SortTypeIndex >= 0 AndAlso SortTypeIndex < SortNames.Length Then
            DrawText(g, SortNames(SortTypeIndex), 9.0F, False, New Rectangle(Position.X + 6, Position.Y, Position.Width - 12 - ScrollDown.Width, Position.Height), Color.FromArgb(62, 58, 57), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End If
        g.DrawImage(ScrollDown, Position.Right - 6 - ScrollDown.Width, Position.Y + GetCenter(Position.Height, ScrollDown.Height), ScrollDown.Width, ScrollDown.Height)
    End Sub

    Private Sub SortDropDownListClick(ByVal e As EventArgs)
        Dim Position = GetSortDropDownListPosition()
        SortContextMenuStrip.Show(PointToScreen(New Point(Position.X, Position.Bottom)))
    End Sub

    Private Function GetSettingTextPosition() As Rectangle
        Dim TextSize = MeasureText(My.Resources.UI.Setting, 9.0F)
        Return New Rectangle(GetSortDropDownListPosition().X - 20 - TextSize.Width, 122, TextSize.Width, 26)
    End Function

    Private Sub DrawSettingText(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        DrawText(g, My.Resources.UI.Setting, 9.0F, False, Position, If(Position.Contains(PointToClient(MousePosition)), Color.FromArgb(255, 140, 0), Color.FromArgb(62, 58, 57)), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding)
    End Sub

    Private Sub SettingTextClick(ByVal e As EventArgs)
        Dim Position = GetSettingTextPosition()
        SettingContextMenuStrip.Show(PointToScreen(New Point(Position.X, Position.Bottom)))
    End Sub

#End Region

#Region "AppList"

    ''' <summary>
    ''' Between the classification list and the scroll bar, as high as the bar.
    ''' </summary>
    Private Function GetAppListPosition() As Rectangle
        Return New Rectangle(200, 159, ClientRectangle.Width - 43 - 204, ClientRectangle.Height - 356)
    End Function

    ''' <summary>
    ''' How far the app list scrolls: the classifications' heights beyond the visible height.
    ''' </summary>
    Private Function GetAppListScrollHeight() As Integer
        If _ClassificationList Is Nothing Then Return 0
        Return Math.Max(0, _ClassificationList.Sum(Function(c) c.Height) - GetAppListPosition().Height)
    End Function

    ''' <summary>
    ''' The top of a classification in client coordinates, after scrolling.
    ''' </summary>
    Private Function GetClassificationTop(ByVal ClassificationIndex As Integer) As Integer
        Dim Top As Integer = GetAppListPosition().Y - AppListScrollValue
        For i = 0 To ClassificationIndex - 1
            Top += _ClassificationList(i).Height
        Next
        Return Top
    End Function

    ''' <summary>
    ''' The tile of the app at AppIndex of a classification whose top is Top.
    ''' </summary>
    Private Shared Function GetAppPosition(ByVal Position As Rectangle, ByVal Top As Integer, ByVal Classification As ClassificationBase, ByVal AppIndex As Integer) As Rectangle
        Dim ColumnWidth As Integer = Position.Width \ ClassificationBase.Columns
        Return New Rectangle(Position.X + (AppIndex Mod ClassificationBase.Columns) * ColumnWidth, Top + If(Classification.HasBar, 50, 0) + (AppIndex \ ClassificationBase.Columns) * Classification.RowHeight, ColumnWidth, Classification.RowHeight)
    End Function

    ''' <summary>
    ''' The tile of App in a classification; Rectangle.Empty when the classification does not show it.
    ''' </summary>
    Private Function GetAppPosition(ByVal App As App, ByVal ClassificationIndex As Integer) As Rectangle
        Dim Classification = _ClassificationList(ClassificationIndex)
        Dim AppIndex = Array.IndexOf(Classification.Apps, App)
        If AppIndex < 0 Then Return Rectangle.Empty
        Return GetAppPosition(GetAppListPosition(), GetClassificationTop(ClassificationIndex), Classification, AppIndex)
    End Function

    ''' <summary>
    ''' The app whose tile holds Point, or Nothing. Only on a hit are the row, column and
    ''' classification set; otherwise they keep the values passed in.
    ''' </summary>
    Private Function GetAppByPoint(ByVal Point As Point, Optional ByRef RowIndex As Integer = -1, Optional ByRef ColumnIndex As Integer = -1, Optional ByRef ClassificationIndex As Integer = -1) As App
        Dim Position = GetAppListPosition()
        If _ClassificationList Is Nothing OrElse Not Position.Contains(Point) Then Return Nothing
        Dim Top As Integer = Position.Y - AppListScrollValue
        For i = 0 To _ClassificationList.Length - 1
            Dim Classification = _ClassificationList(i)
            Dim Height = Classification.Height
            If Point.Y >= Top AndAlso Point.Y < Top + Height Then
                Dim Y As Integer = Point.Y - Top - If(Classification.HasBar, 50, 0)
                If Y < 0 Then Return Nothing
                Dim Row As Integer = Y \ Classification.RowHeight
                Dim Column As Integer = (Point.X - Position.X) \ (Position.Width \ ClassificationBase.Columns)
                Dim AppIndex As Integer = Row * ClassificationBase.Columns + Column
                If Column >= ClassificationBase.Columns OrElse AppIndex >= Classification.Apps.Length Then Return Nothing
                RowIndex = Row
                ColumnIndex = Column
                ClassificationIndex = i
                Return Classification.Apps(AppIndex)
            End If
            Top += Height
        Next
        Return Nothing
    End Function

    Private Sub DrawAppList(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        Dim OldClip = g.Clip
        g.Clip = New Region(Position)
        If _ClassificationList Is Nothing Then
            If _ProgressTimer.Enabled Then DrawProgress(g, Position)
        Else
            Dim Top As Integer = Position.Y - AppListScrollValue
            For i = 0 To _ClassificationList.Length - 1
                Dim Classification = _ClassificationList(i)
                Dim Height = Classification.Height
                If Top + Height > ClipRectangle.Y AndAlso Top < ClipRectangle.Bottom Then
                    If Classification.HasBar Then
                        DrawText(g, Classification.LocalName, 11.0F, True, New Rectangle(Position.X + 8, Top + 10, Position.Width - 16, 30), Color.FromArgb(62, 58, 57), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                        g.DrawLine(New Pen(Color.FromArgb(220, 221, 221)), Position.X + 8, Top + 42, Position.Right - 8, Top + 42)
                    End If
                    Dim Apps = Classification.Apps
                    For AppIndex = 0 To Apps.Length - 1
                        Dim rectApp = GetAppPosition(Position, Top, Classification, AppIndex)
                        If rectApp.IntersectsWith(ClipRectangle) Then DrawApp(g, Apps(AppIndex), rectApp, i)
                    Next
                End If
                Top += Height
            Next
        End If
        g.Clip = OldClip
    End Sub

    ''' <summary>
    ''' A tile: the icon over the name, on a blue ground when selected and a paler one under the
    ''' pointer. An app without an icon shows its first letter.
    ''' </summary>
    Private Sub DrawApp(ByVal g As Graphics, ByVal App As App, ByVal Position As Rectangle, ByVal ClassificationIndex As Integer)
        Dim rectTile = Rectangle.Inflate(Position, -4, -3)
        If App Is _SelectedApp AndAlso ClassificationIndex = _ActiveClassificationIndex Then
            g.FillRectangle(New SolidBrush(Color.FromArgb(204, 232, 255)), rectTile)
            g.DrawRectangle(New Pen(Color.FromArgb(153, 209, 255)), rectTile.X, rectTile.Y, rectTile.Width - 1, rectTile.Height - 1)
        ElseIf App Is _MouseOnApp AndAlso ClassificationIndex = _MouseOnClassificationIndex Then
            g.FillRectangle(New SolidBrush(Color.FromArgb(229, 243, 255)), rectTile)
        End If
        Dim rectIcon As New Rectangle(Position.X + GetCenter(Position.Width, 48), Position.Y + 8, 48, 48)
        If App.Icon IsNot Nothing Then
            g.DrawImage(App.Icon, rectIcon)
        Else
            g.FillRectangle(New SolidBrush(Color.FromArgb(160, 160, 160)), rectIcon)
            DrawText(g, App.Name.Substring(0, Math.Min(1, App.Name.Length)), 18.0F, True, rectIcon, Color.White, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End If
        DrawText(g, App.Name, 9.0F, False, New Rectangle(Position.X + 4, Position.Y + 60, Position.Width - 8, Position.Height - 62), Color.FromArgb(62, 58, 57), TextFormatFlags.HorizontalCenter Or TextFormatFlags.Top Or TextFormatFlags.EndEllipsis)
    End Sub

    ''' <summary>
    ''' Eight dots round the list's centre; the one at _ProgressStep is dark.
    ''' </summary>
    Private Sub DrawProgress(ByVal g As Graphics, ByVal Position As Rectangle)
        Dim Center As New Point(Position.X + Position.Width \ 2, Position.Y + Position.Height \ 2)
        For i = 0 To 7
            Dim Angle As Double = i * Math.PI / 4
            Dim Shade As Integer = If((i - _ProgressStep) Mod 8 = 0, 89, 200)
            g.FillEllipse(New SolidBrush(Color.FromArgb(Shade, Shade, Shade)), CSng(Center.X + 20 * Math.Cos(Angle) - 4), CSng(Center.Y + 20 * Math.Sin(Angle) - 4), 8.0F, 8.0F)
        Next
    End Sub

    Private Sub _ProgressTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _ProgressTimer.Elapsed
        _ProgressStep = (_ProgressStep + 1) Mod 8
        Invalidate(GetAppListPosition())
    End Sub

    ''' <summary>
    ''' One notch (120) scrolls 120 pixels.
    ''' </summary>
    Private Sub AppListMouseWheel(ByVal e As MouseEventArgs)
        If _ClassificationList Is Nothing Then Exit Sub
        AppListScrollValue -= e.Delta
    End Sub

    Private _LastPanPoint As Point
    Private _LastPanTime As Date

    ''' <summary>
    ''' How far a pan moved up or down since its previous message; a pan message more than 200 ms
    ''' after the last one starts a new gesture and moves nothing.
    ''' </summary>
    Private Function GetPanDelta(ByVal e As GestureHelper.PanEventArgs) As Integer
        Dim Delta As Integer = If((Date.UtcNow - _LastPanTime).TotalMilliseconds < 200, e.Point.Y - _LastPanPoint.Y, 0)
        _LastPanPoint = e.Point
        _LastPanTime = Date.UtcNow
        Return Delta
    End Function

    ''' <summary>
    ''' The list follows the finger: dragging down shows what lies above.
    ''' </summary>
    Private Sub AppListPan(ByVal e As GestureHelper.PanEventArgs)
        If _ClassificationList Is Nothing Then Exit Sub
        AppListScrollValue -= GetPanDelta(e)
    End Sub

#End Region

#Region "Classification list"

    Private Function GetClassificationUpPosition() As Rectangle
        Return New Rectangle(10, 159, 180, 16)
    End Function

    Private Function GetClassificationListPosition() As Rectangle
        Return New Rectangle(10, 175, 180, ClientRectangle.Height - 388)
    End Function

    Private Function GetClassificationDownPosition() As Rectangle
        Return New Rectangle(10, ClientRectangle.Height - 213, 180, 16)
    End Function

    Private Function GetClassificationListScrollHeight() As Integer
        If _ClassificationList Is Nothing Then Return 0
        Return Math.Max(0, _ClassificationList.Length * ClassificationItemHeight - GetClassificationListPosition().Height)
    End Function

    ''' <summary>
    ''' The index of the classification row under Point; -1 for none.
    ''' </summary>
    Private Function GetClassificationIndexByPoint(ByVal Point As Point) As Integer
        Dim Position = GetClassificationListPosition()
        If _ClassificationList Is Nothing OrElse Not Position.Contains(Point) Then Return -1
        Dim Index As Integer = (Point.Y - Position.Y + ClassificationScrollValue) \ ClassificationItemHeight
        Return If(Index < _ClassificationList.Length, Index, -1)
    End Function

    Private Sub DrawClassificationList(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        If _ClassificationList Is Nothing Then Exit Sub
        Dim OldClip = g.Clip
        g.Clip = New Region(Position)
        For i = 0 To _ClassificationList.Length - 1
            Dim Classification = _ClassificationList(i)
            Dim rectItem As New Rectangle(Position.X, Position.Y - ClassificationScrollValue + i * ClassificationItemHeight, Position.Width, ClassificationItemHeight)
            If Not rectItem.IntersectsWith(ClipRectangle) Then Continue For
            If Classification Is SelectedClassification Then
                g.FillRectangle(New SolidBrush(Color.FromArgb(255, 170, 0)), rectItem)
            ElseIf i = _MouseOnClassificationItem Then
                g.FillRectangle(New SolidBrush(Color.FromArgb(234, 232, 226)), rectItem)
            End If
            Dim Icon As Bitmap = If(String.IsNullOrEmpty(Classification.BackgroundImageFileName), Nothing, My.Resources.Icons.GetBitmap(Classification.BackgroundImageFileName))
            If Icon IsNot Nothing Then g.DrawImage(Icon, rectItem.X + 4, rectItem.Y + 2, 32, 32)
            DrawText(g, Classification.LocalName, 9.0F, Classification Is SelectedClassification, New Rectangle(rectItem.X + 40, rectItem.Y, rectItem.Width - 44, rectItem.Height), If(Classification Is SelectedClassification, Color.White, Color.FromArgb(62, 58, 57)), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        Next
        g.Clip = OldClip
    End Sub

    Private Sub ClassificationListClick(ByVal e As EventArgs)
        Dim Index = GetClassificationIndexByPoint(_MouseDownPosition)
        If Index >= 0 Then SelectedClassification = _ClassificationList(Index)
    End Sub

    Private Sub ClassificationListMouseMove(ByVal e As MouseEventArgs)
        Dim Index = GetClassificationIndexByPoint(e.Location)
        If Index >= 0 Then Cursor = Cursors.Hand
        If Index <> _MouseOnClassificationItem Then
            _MouseOnClassificationItem = Index
            Invalidate(GetClassificationListPosition())
        End If
    End Sub

    Private Sub ClassificationListMouseOut(ByVal e As EventArgs)
        _MouseOnClassificationItem = -1
        Invalidate(GetClassificationListPosition())
    End Sub

    ''' <summary>
    ''' One notch (120) scrolls one row.
    ''' </summary>
    Private Sub ClassificationListMouseWheel(ByVal e As MouseEventArgs)
        ClassificationScrollValue -= e.Delta * ClassificationItemHeight \ 120
    End Sub

    ''' <summary>
    ''' Up and Down select the previous and next classification and scroll it into view.
    ''' </summary>
    Private Sub ClassificationListKeyDown(ByVal e As KeyEventArgs)
        If _ClassificationList Is Nothing OrElse _ClassificationList.Length = 0 Then Exit Sub
        Dim Index = Array.IndexOf(_ClassificationList, SelectedClassification)
        Select Case e.KeyCode
            Case Keys.Up
                Index = Math.Max(0, Index - 1)
            Case Keys.Down
                Index = Math.Min(_ClassificationList.Length - 1, Index + 1)
            Case Else
                Exit Sub
        End Select
        SelectedClassification = _ClassificationList(Index)
        Dim Top As Integer = Index * ClassificationItemHeight
        If Top < ClassificationScrollValue Then
            ClassificationScrollValue = Top
        ElseIf Top + ClassificationItemHeight > ClassificationScrollValue + GetClassificationListPosition().Height Then
            ClassificationScrollValue = Top + ClassificationItemHeight - GetClassificationListPosition().Height
        End If
    End Sub

    Private Sub ClassificationListPan(ByVal e As GestureHelper.PanEventArgs)
        ClassificationScrollValue -= GetPanDelta(e)
    End Sub

    Private Sub DrawClassificationUp(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        DrawClassificationArrow(g, Position, ScrollUp, ScrollUpMouseOn, ScrollUpMouseDown)
    End Sub

    Private Sub DrawClassificationDown(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        DrawClassificationArrow(g, Position, ScrollDown, ScrollDownMouseOn, ScrollDownMouseDown)
    End Sub

    Private Sub DrawClassificationArrow(ByVal g As Graphics, ByVal Position As Rectangle, ByVal Normal As Bitmap, ByVal MouseOn As Bitmap, ByVal MouseDown As Bitmap)
        Dim Image = Normal
        If Position.Contains(PointToClient(MousePosition)) Then Image = If(MouseButtons = Windows.Forms.MouseButtons.Left, MouseDown, MouseOn)
        g.DrawImage(Image, Position.X + GetCenter(Position.Width, Image.Width), Position.Y + GetCenter(Position.Height, Image.Height), Image.Width, Image.Height)
    End Sub

    Private Sub ClassificationUpMouseDown(ByVal e As MouseEventArgs)
        ClassificationScrollValue -= ClassificationItemHeight
    End Sub

    Private Sub ClassificationDownMouseDown(ByVal e As MouseEventArgs)
        ClassificationScrollValue += ClassificationItemHeight
    End Sub

#End Region

#Region "Info box"

    ''' <summary>
    ''' Across the window under the lists.
    ''' </summary>
    Private Function GetInfoBoxPosition() As Rectangle
        Return New Rectangle(10, ClientRectangle.Height - 190, ClientRectangle.Width - 20, 180)
    End Function

    ''' <summary>
    ''' The app under the pointer, else the selected one: its icon, name and introduction.
    ''' </summary>
    Private Sub DrawInfoBox(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        g.FillRectangle(New SolidBrush(Color.FromArgb(247, 246, 242)), Position)
        g.DrawRectangle(New Pen(Color.FromArgb(220, 221, 221)), Position.X, Position.Y, Position.Width - 1, Position.Height - 1)
        Dim App = If(_MouseOnApp IsNot Nothing, _MouseOnApp, _SelectedApp)
        If App Is Nothing Then Exit Sub
        Dim rectIcon As New Rectangle(Position.X + 20, Position.Y + 16, 64, 64)
        If App.Icon IsNot Nothing Then g.DrawImage(App.Icon, rectIcon)
        DrawText(g, App.Name, 12.0F, True, New Rectangle(Position.X + 100, Position.Y + 12, Position.Width - 320, 28), Color.FromArgb(62, 58, 57), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        If Not String.IsNullOrEmpty(App.Introduction) Then
            DrawText(g, App.Introduction, 9.0F, False, New Rectangle(Position.X + 100, Position.Y + 44, Position.Width - 320, GetCommandBarPosition().Y - Position.Y - 48), Color.FromArgb(89, 87, 87), TextFormatFlags.Left Or TextFormatFlags.WordBreak Or TextFormatFlags.EndEllipsis)
        End If
    End Sub

    ''' <summary>
    ''' Along the info box's bottom; the command buttons sit in it from 50 pixels in.
    ''' </summary>
    Private Function GetCommandBarPosition() As Rectangle
        Dim Position = GetInfoBoxPosition()
        Return New Rectangle(Position.X + 50, Position.Bottom - 66, 520, 60)
    End Function

    ''' <summary>
    ''' A line over the buttons, drawn while the bar has an app to act on.
    ''' </summary>
    Private Sub DrawCommandBar(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
        If If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, SelectedApp, MouseOnApp) Is Nothing Then Exit Sub
        g.DrawLine(New Pen(Color.FromArgb(220, 221, 221)), Position.X + 50, Position.Y, Position.Right, Position.Y)
    End Sub

    ''' <summary>
    ''' Moves the buttons' icons up to show their labels while the pointer is on the bar.
    ''' </summary>
    Private Sub CommandBarMouseEnter(ByVal e As EventArgs)
        _CommandBarTop = 20
        Invalidate(GetCommandBarPosition())
    End Sub

    Private Sub CommandBarMouseOut(ByVal e As EventArgs)
        _CommandBarTop = 0
        Invalidate(GetCommandBarPosition())
    End Sub

#End Region

#Region "Painting and input"

    ''' <summary>
    ''' The box drawn last (topmost) whose position holds Point.
    ''' </summary>
    Private Function GetBoxByPoint(ByVal Point As Point) As BoxPosition
        For i = _BoxList.Count - 1 To 0 Step -1
            If _BoxList(i).GetPosition().Contains(Point) Then Return _BoxList(i)
        Next
        Return Nothing
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If _Background IsNot Nothing Then e.Graphics.DrawImageUnscaled(_Background, 0, 0)
        For Each Box In _BoxList
            Dim Position = Box.GetPosition()
            If Not Position.IsEmpty AndAlso Position.IntersectsWith(e.ClipRectangle) Then Box.Draw(e.Graphics, Position, e.ClipRectangle)
        Next
    End Sub

    Protected Overrides Sub OnClientSizeChanged(ByVal e As EventArgs)
        MyBase.OnClientSizeChanged(e)
        If SearchTextBox IsNot Nothing Then LayoutWindow()
    End Sub

    ''' <summary>
    ''' The window's client size is final once its handle exists.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        LayoutWindow()
    End Sub

    ''' <summary>
    ''' Fits the columns, the frame and the search box to the window's size.
    ''' </summary>
    Private Sub LayoutWindow()
        ClassificationBase.Columns = GetAppListPosition().Width \ MinimumColumnWidth
        CreateBitmap()
        SearchTextBox.Bounds = GetSearchTextBoxPosition()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Boxes are entered and left by their own rectangles, so the command bar stays entered while
    ''' the pointer is on one of its buttons. Moves go to the topmost box, or only to the box that
    ''' captured a press.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim Pressed = BoxPosition.Pressed
        If Pressed IsNot Nothing AndAlso Pressed.Capture AndAlso e.Button <> Windows.Forms.MouseButtons.None Then
            Pressed.MouseDrag?.Invoke(e)
        Else
            For Each Box In _BoxList
                Dim IsMouseOn = Box.GetPosition().Contains(e.Location)
                If IsMouseOn <> Box.IsMouseOn Then
                    Box.IsMouseOn = IsMouseOn
                    If IsMouseOn Then Box.MouseEnter?.Invoke(e) Else Box.MouseLeave?.Invoke(e)
                    If Box.RepaintOnHover Then Invalidate(Box.GetPosition())
                End If
            Next
            Dim Target = GetBoxByPoint(e.Location)
            Cursor = If(Target?.Cursor, Cursors.Default)
            If Target IsNot Nothing Then
                Target.MouseMove?.Invoke(e)
                If Target.RepaintOnPress Then Invalidate(Target.GetPosition())
            End If
        End If
        _LastMousePosition = e.Location
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        For Each Box In _BoxList
            If Box.IsMouseOn Then
                Box.IsMouseOn = False
                Box.MouseLeave?.Invoke(e)
                If Box.RepaintOnHover Then Invalidate(Box.GetPosition())
            End If
        Next
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' A press in a box that takes keys gives it the keyboard.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        _MouseDownPosition = e.Location
        Dim Target = GetBoxByPoint(e.Location)
        BoxPosition.Pressed = Target
        If Target Is Nothing Then Exit Sub
        If Target.HasKeys Then
            BoxPosition.Focused = Target
            ActiveControl = Nothing
            Focus()
        End If
        Target.MouseDown?.Invoke(e)
        If Target.RepaintOnPress Then Invalidate(Target.GetPosition())
    End Sub

    ''' <summary>
    ''' The release goes to the capturing box, else to the box under the pointer; it is a click when
    ''' the left button went down and up in the same box.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        Dim Pressed = BoxPosition.Pressed
        BoxPosition.Pressed = Nothing
        Dim Target = If(Pressed IsNot Nothing AndAlso Pressed.Capture, Pressed, GetBoxByPoint(e.Location))
        If Target Is Nothing Then Exit Sub
        Target.MouseUp?.Invoke(e)
        If Target Is Pressed AndAlso e.Button = Windows.Forms.MouseButtons.Left AndAlso Target.GetPosition().Contains(e.Location) Then Target.Click?.Invoke(e)
        If Target.RepaintOnPress Then Invalidate(Target.GetPosition())
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        GetBoxByPoint(e.Location)?.DoubleClick?.Invoke(e)
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        GetBoxByPoint(e.Location)?.MouseWheel?.Invoke(e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        BoxPosition.Focused?.KeyDown?.Invoke(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        BoxPosition.Focused?.KeyPress?.Invoke(e)
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        BoxPosition.Focused?.KeyUp?.Invoke(e)
    End Sub

    ''' <summary>
    ''' Arrows, Enter and the menu key go to the focused box instead of moving the focus.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        If BoxPosition.Focused IsNot Nothing Then
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Enter, Keys.Apps
                    Return True
            End Select
        End If
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub WndProc(ByRef m As Message)
        If GestureHelper IsNot Nothing AndAlso GestureHelper.WndProc(m) Then Return
        MyBase.WndProc(m)
    End Sub

    Private Sub GestureHelper_Pan(ByVal sender As Object, ByVal e As GestureHelper.PanEventArgs) Handles GestureHelper.Pan
        GetBoxByPoint(PointToClient(e.Point))?.Pan?.Invoke(e)
    End Sub

    Private _TimerBox As BoxPosition
    Private _TimerPosition As Point
    Private _TimerButtons As MouseButtons
    Private _HoverTicks As Integer
    Private _ToolTipApp As App

    ''' <summary>
    ''' Every 100 ms: repaints the info box when its app may have changed, the boxes the pointer
    ''' went from and to (their looks follow the pointer and the buttons), and after half a second
    ''' at rest on an app shows its full name.
    ''' </summary>
    Private Sub _MouseTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _MouseTimer.Tick
        If _DrawInfoBox Then
            _DrawInfoBox = False
            Invalidate(GetInfoBoxPosition())
        End If
        Dim pt As Point = PointToClient(MousePosition)
        Dim Box = If(ClientRectangle.Contains(pt), GetBoxByPoint(pt), Nothing)
        If Box IsNot _TimerBox OrElse MouseButtons <> _TimerButtons Then
            If _TimerBox IsNot Nothing Then Invalidate(_TimerBox.GetPosition())
            If Box IsNot Nothing Then Invalidate(Box.GetPosition())
        End If
        If pt = _TimerPosition Then
            _HoverTicks += 1
            If _HoverTicks >= 5 AndAlso MouseOnApp IsNot Nothing AndAlso MouseOnApp IsNot _ToolTipApp Then
                _ToolTipApp = MouseOnApp
                ToolTip.Show(MouseOnApp.Name, Me, pt.X + 12, pt.Y + 20, 5000)
            End If
        Else
            _HoverTicks = 0
            If _ToolTipApp IsNot Nothing AndAlso _ToolTipApp IsNot MouseOnApp Then
                _ToolTipApp = Nothing
                ToolTip.Hide(Me)
            End If
        End If
        _TimerBox = Box
        _TimerPosition = pt
        _TimerButtons = MouseButtons
    End Sub

#End Region

End Class
