' Lays out, paints and handles clicks for the form's owner-drawn command bar buttons (collect and
' run), the info box "more" button and the centred login prompt, and holds the form's state
' properties. Each drawn element has a Get…Position function, and the matching Draw… and …Click
' methods work from that rectangle; an empty rectangle means the element is not shown. Hover and
' pressed looks are worked out at paint time from the live mouse position and buttons. Property
' setters invalidate only the areas their change affects, so a setter must run before the repaint
' that depends on it.
Imports System.Threading
Imports Quasavel.Win32
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Quasavel.Web
Imports Quasavel.IPCCore

Partial Public Class FrmAppList
	Inherits Form

#Region "命令框"

	Private Function GetCommandCollectionButtonPosition() As Rectangle
		' A hovered app in a list (classification index not -1) wins over the selected one, so the
		' bar describes whatever is under the mouse.
		Dim app = If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, SelectedApp, MouseOnApp)
		If app IsNot Nothing Then
			Dim position = GetCommandBarPosition()
			Select Case ShowType
				Case ShowTypes.Customize
					' The classification that matters is the active one when nothing is hovered
					' and the hovered one otherwise; any index other than 0 gives an 80-pixel
					' button, and index 0 gives 100.
					If ((MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing) AndAlso _ActiveClassificationIndex <> 0) OrElse (MouseOnClassificationIndex <> -1 AndAlso MouseOnApp IsNot Nothing AndAlso MouseOnClassificationIndex <> 0) Then
						' With a bar left edge of 300, the collect button spans 350 to 430, and
						' the run button then starts at 430 in GetCommandExecuteButtonPosition.
						Return New Rectangle(position.Left + 50, position.Y, 80, position.Height)
					Else
						Return New Rectangle(position.Left + 50, position.Y, 100, position.Height)
					End If
				Case ShowTypes.All
					Return New Rectangle(position.Left + 50, position.Y, 100, position.Height)
			End Select
		End If
		' An empty rectangle is returned when no app applies or ShowType is neither case, and
		' callers treat that as "not shown".
		Return Nothing
	End Function

	Private Sub DrawCommandCollectionButton(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
		Dim app = If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, SelectedApp, MouseOnApp)
		If app IsNot Nothing Then
			Dim OldRegion = g.Clip
			' Clipping to the button keeps the image and label from spilling into nearby bar
			' content while the bar is offset by _CommandBarTop.
			g.SetClip(Position)
			' The icon sits in a 40-pixel band that starts 20 pixels below the button top and is
			' shifted up by _CommandBarTop, with GetCenter offsets on both axes.
			Dim CollectionButtonPosition = New Rectangle(Position.Left + GetCenter(Position.Width, CommandCollectionButton.Width), Position.Top + 20 - _CommandBarTop + GetCenter(40, CommandCollectionButton.Height), CommandCollectionButton.Width, CommandCollectionButton.Height)
			Dim pt = PointToClient(Control.MousePosition)
			If Position.Contains(pt) Then
				If Control.MouseButtons = System.Windows.Forms.MouseButtons.Left Then
					g.DrawImage(CommandCollectionButtonMouseDown, CollectionButtonPosition)
				Else
					g.DrawImage(CommandCollectionButtonMouseOn, CollectionButtonPosition)
				End If
			Else
				g.DrawImage(CommandCollectionButton, CollectionButtonPosition)
			End If
			Using LabelFont As New Font(TextFont, 9.0!, FontStyle.Regular, GraphicsUnit.Point)
				' The caption goes in the 20 pixels directly under the icon band.
				TextRenderer.DrawText(g, My.Resources.UI.CollectButton, LabelFont, New Rectangle(Position.Left, Position.Top + 20 - _CommandBarTop + 40, Position.Width, 20), Color.FromArgb(&H79, &H6A, &H56), TextFormatFlags.PreserveGraphicsClipping Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
			End Using
			' Graphics.Clip hands back a copy, so the saved region is put back and then disposed.
			g.Clip = OldRegion
			OldRegion.Dispose()
		End If
	End Sub

	Private Sub CommandCollectionButtonClick(ByVal e As EventArgs)
		' Unlike the drawing code, the click always acts on the selected app, never on the hovered
		' one.
		Dim app = SelectedApp
		If app IsNot Nothing Then
			Select Case ShowType
				Case ShowTypes.Customize
					' In Customize mode, only the CustomizeCategory entries already loaded into
					' _ClassificationList are offered as targets.
					Dim categories As CustomizeCategory() = _ClassificationList.OfType(Of CustomizeCategory).ToArray()
					ShowCategorySelector(app, categories)
				Case ShowTypes.All
					' In All mode, the channel is asked for categories for this process, and only
					' those both active and list-open are offered.
					ShowCategorySelector(app, (From ci In Channel.GetChannel().OnGetAppListCategories(Process.GetCurrentProcess().Id) Where (ci.IsActive AndAlso ci.ListOpen) Select New CustomizeCategory(ci.ID, ci.Caption)).ToArray)
			End Select
		End If
	End Sub

	Private Function GetCommandExecuteButtonPosition() As Rectangle
		Dim app = If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, SelectedApp, MouseOnApp)
		If app IsNot Nothing Then
			Dim position = GetCommandBarPosition()
			Select Case ShowType
				Case ShowTypes.Customize
					If ((MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing) AndAlso _ActiveClassificationIndex <> 0) OrElse (MouseOnClassificationIndex <> -1 AndAlso MouseOnApp IsNot Nothing AndAlso MouseOnClassificationIndex <> 0) Then
						' The run button sits right after the collect button and uses the same 80
						' or 100 width, so the two stay side by side.
						Return New Rectangle(position.Left + 50 + 80, position.Y, 80, position.Height)
					Else
						Return New Rectangle(position.Left + 50 + 100, position.Y, 100, position.Height)
					End If
				Case ShowTypes.All
					Return New Rectangle(position.Left + 50 + 100, position.Y, 100, position.Height)
			End Select
		End If
		Return Nothing
	End Function

	Private Sub DrawCommandExecuteButton(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
		Dim app = If(MouseOnClassificationIndex = -1 OrElse MouseOnApp Is Nothing, SelectedApp, MouseOnApp)
		If app IsNot Nothing Then
			Dim OldRegion = g.Clip
			g.SetClip(Position)
			Dim ExecuteButtonPosition = New Rectangle(Position.Left + GetCenter(Position.Width, CommandExecuteButton.Width), Position.Top + 20 - _CommandBarTop + GetCenter(40, CommandExecuteButton.Height), CommandExecuteButton.Width, CommandExecuteButton.Height)
			Dim pt = PointToClient(Control.MousePosition)
			If Position.Contains(pt) Then
				If Control.MouseButtons = System.Windows.Forms.MouseButtons.Left Then
					g.DrawImage(CommandExecuteButtonMouseDown, ExecuteButtonPosition)
				Else
					g.DrawImage(CommandExecuteButtonMouseOn, ExecuteButtonPosition)
				End If
			Else
				g.DrawImage(CommandExecuteButton, ExecuteButtonPosition)
			End If
			Using LabelFont As New Font(TextFont, 9.0!, FontStyle.Regular, GraphicsUnit.Point)
				TextRenderer.DrawText(g, My.Resources.UI.ExecuteButton, LabelFont, New Rectangle(Position.Left, Position.Top + 20 - _CommandBarTop + 40, Position.Width, 20), Color.FromArgb(&H79, &H6A, &H56), TextFormatFlags.PreserveGraphicsClipping Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
			End Using
			g.Clip = OldRegion
			OldRegion.Dispose()
		End If
	End Sub

	Private Sub CommandExecuteButtonClick(ByVal e As EventArgs)
		Dim app = SelectedApp
		If app IsNot Nothing Then
			Dim ExecuteButtonPosition = GetCommandExecuteButtonPosition()
			' The run call gets the screen point at the button's bottom-left corner.
			RunApp(SelectedApp, PointToScreen(New Point(ExecuteButtonPosition.X, ExecuteButtonPosition.Bottom)))
		End If
	End Sub

#End Region

#Region "信息栏"

	Private Function GetInfoReadMoreTextPosition() As Rectangle
		' This uses the backing fields directly, so any hovered app counts, even without a
		' classification index.
		Dim app = If(_MouseOnApp IsNot Nothing, _MouseOnApp, _SelectedApp)
		' The "more" button shows only when there is an introduction or a screenshot list to point
		' to.
		If app IsNot Nothing AndAlso (Not String.IsNullOrEmpty(app.Introduction) OrElse app.ScreenShotList IsNot Nothing) Then
			Dim position = GetInfoBoxPosition()
			' Placed 195 pixels from the right client edge and 35 pixels above the info box
			' bottom; at the default width of 950 that gives x = 755.
			Return New Rectangle(ClientRectangle.Width - 157 - 38, position.Bottom - 35, MoreButton.Width, MoreButton.Height)
		End If
		Return Nothing
	End Function

	Private Sub DrawInfoReadMoreText(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
		Dim pt = PointToClient(Control.MousePosition)
		If Position.Contains(pt) Then
			If Control.MouseButtons = System.Windows.Forms.MouseButtons.Left Then
				g.DrawImage(MoreMouseDown, Position)
			Else
				g.DrawImage(MoreMouseOn, Position)
			End If
		Else
			' Without hover, the idle image depends on the mode; any other ShowType draws nothing.
			Select Case ShowType
				Case ShowTypes.Customize
					g.DrawImage(MoreButton, Position)
				Case ShowTypes.All
					g.DrawImage(ShoppingMoreButton, Position)
			End Select
		End If
	End Sub

	Private Sub InfoReadMoreTextClick(ByVal e As EventArgs)
		Dim app = If(_MouseOnApp IsNot Nothing, _MouseOnApp, _SelectedApp)
		If app IsNot Nothing AndAlso (Not String.IsNullOrEmpty(app.Introduction) OrElse app.ScreenShotList IsNot Nothing) Then
			' The app's English name is path-encoded before it is placed into the page address
			' that is opened.
			Process.Start(String.Format("https://apps.vendor.example/{0}/", HttpUtility2.PathEncode(app.EnglishName)))
		End If
	End Sub

#End Region

#Region "登录提示"

	Private Function GetLoginButtonPosition() As Rectangle
		If Not IsLogin Then
			Dim position = GetAppListPosition()
			' The size differences are halved with floating division and CInt rounds half to even,
			' so a spare width of 101 gives an offset of 50.
			Return New Rectangle(CInt(position.X + (position.Width - LoginLargeButton.Width) / 2), CInt(position.Y + (position.Height - LoginLargeButton.Height) / 2), LoginLargeButton.Width, LoginLargeButton.Height)
		End If
		Return Nothing
	End Function

	Private Sub DrawLoginButton(ByVal g As Graphics, ByVal Position As Rectangle, ByVal ClipRectangle As Rectangle)
		g.DrawImage(LoginLargeButton, Position)
	End Sub

	Private Sub LoginButtonClick(ByVal e As EventArgs)
		' The customised list is reloaded only when login succeeds.
		If LoginVirtualDisk(True) Then
			GetCustomizeAppList()
		End If
	End Sub

#End Region

#Region "属性"

	Private Property FirstClassificationIndex() As Integer
		Get
			Return _FirstClassificationIndex
		End Get
		Set(ByVal value As Integer)
			If _FirstClassificationIndex <> value Then
				_FirstClassificationIndex = value
				' Only the classification list area is repainted when the first visible index
				' changes.
				Invalidate(GetClassificationListPosition)
			End If
		End Set
	End Property

	Private ReadOnly Property IsLogin() As Boolean
		Get
			' Reading this can start a login check through LoginAccount, so it is not free.
			Return Not String.IsNullOrEmpty(LoginAccount)
		End Get
	End Property

	Protected Overrides ReadOnly Property DefaultSize() As Size
		Get
			Return New Size(950, 680)
		End Get
	End Property


	Public Property AppListScrollValue() As Integer
		Get
			Return _AppListScrollValue
		End Get
		Set(ByVal value As Integer)
			If _AppListScrollValue <> value Then
				' The value is clamped to 0 through GetAppListScrollHeight(); with a scroll height
				' of 300, setting 500 stores 300. The change test compares the value before
				' clamping, so out-of-range sets still repaint.
				_AppListScrollValue = Math.Max(0, Math.Min(GetAppListScrollHeight(), value))
				Invalidate(GetAppListPosition)
				Invalidate(GetAppListScrollBarPosition)
			End If
		End Set
	End Property


	Private ReadOnly Property SelectedApp() As FrmAppList.App
		Get
			Return _SelectedApp
		End Get
	End Property

	Private Sub SetSelectedApp(ByVal value As FrmAppList.App, ByVal ClassificationIndex As Integer)
		' Both the old and new items are invalidated, the old one before the fields change, so the
		' old highlight is erased and the new one drawn.
		If Not Object.ReferenceEquals(_SelectedApp, value) OrElse _ActiveClassificationIndex <> ClassificationIndex Then
			'设置上一次选项的焦点
			Invalidate(_SelectedApp, _ActiveClassificationIndex)
			_ActiveClassificationIndex = ClassificationIndex
			_SelectedApp = value
			'设置当前选项的焦点
			Invalidate(_SelectedApp, _ActiveClassificationIndex)
			_DrawInfoBox = True
		End If
	End Sub

	Private ReadOnly Property MouseOnClassificationIndex() As Integer
		Get
			Return _MouseOnClassificationIndex
		End Get
	End Property

	Private ReadOnly Property MouseOnApp() As FrmAppList.App
		Get
			Return _MouseOnApp
		End Get
	End Property

	Private Sub SetMouseOnApp(ByVal value As FrmAppList.App, ByVal ClassificationIndex As Integer)
		If Not Object.ReferenceEquals(_MouseOnApp, value) OrElse _MouseOnClassificationIndex <> ClassificationIndex Then
			_MouseOnApp = value
			_MouseOnClassificationIndex = ClassificationIndex
			' Hover changes repaint nothing here; they only flag the info box for redraw.
			_DrawInfoBox = True
		End If
	End Sub


	Private Property SelectedClassification() As ClassificationBase
		Get
			Return _SelectedClassification
		End Get
		Set(ByVal value As ClassificationBase)
			' Reassigning the same object is ignored, so SetSelectedClassification runs only on a
			' real change.
			If Object.ReferenceEquals(SelectedClassification, value) Then
				Return
			End If
			SetSelectedClassification(value)
		End Set
	End Property

	Private Property ClassificationScrollValue() As Integer
		Get
			Return _ClassificationScrollValue
		End Get
		Set(ByVal value As Integer)
			If _ClassificationScrollValue <> value Then
				' Clamped to 0 through GetClassificationListScrollHeight() in the same way as
				' AppListScrollValue.
				_ClassificationScrollValue = Math.Max(0, Math.Min(GetClassificationListScrollHeight(), value))
				Invalidate(GetClassificationListPosition)
			End If
		End Set
	End Property

	Property ShowType() As ShowTypes
		Get
			Return _ShowType
		End Get
		Set(ByVal value As ShowTypes)
			If _ShowType <> value Then
				_ShowType = value
				' The old list is freed and cleared before reloading, so the loaders start from an
				' empty list; the whole form is then repainted.
				Me.FreeClassificationList()
				_ClassificationList = Nothing
				Select Case _ShowType
					Case ShowTypes.Customize
						GetCustomizeAppList()
					Case ShowTypes.All
						GetSystemAppList()
				End Select
				Invalidate()
			End If
		End Set
	End Property

	Property TitlePosition() As Rectangle
		Get
			Return _TitlePosition
		End Get
		Set(ByVal value As Rectangle)
			' The old area and the new one are both invalidated, so a moved title is erased where
			' it was and drawn where it goes, even if the rectangle is unchanged.
			Invalidate(_TitlePosition)
			_TitlePosition = value
			Invalidate(_TitlePosition)
		End Set
	End Property


	Public Property SortTypeIndex() As Integer
		Get
			Return ClassificationBase.SortIndex
		End Get
		Set(ByVal value As Integer)
			' Sort order lives on the ClassificationBase type, not on this form, and changing it
			' sends the list back to the top.
			ClassificationBase.SortIndex = value
			Invalidate(GetSortDropDownListPosition)
			AppListScrollValue = 0
			Invalidate(GetAppListPosition)
		End Set
	End Property

	Public Property SearchText() As String
		Get
			Return ClassificationBase.Filter
		End Get
		Set(ByVal value As String)
			' The filter also lives on ClassificationBase; the scroll resets to 0 so results are
			' shown from the start.
			ClassificationBase.Filter = value
			AppListScrollValue = 0
			Invalidate(GetAppListPosition)
			Invalidate(GetAppListScrollBarPosition)
		End Set
	End Property


	Private ReadOnly Property LoginAccount() As String
		Get
			Try
				If String.IsNullOrEmpty(_LoginAccount) Then
					' While no account is known, checks are limited to one per second; once an
					' account is cached, no further checks are made.
					If (Date.UtcNow - _LastCheckLoginStatusTime).TotalSeconds > 1 Then
						' The first lookup, while the timestamp is still at its default, runs
						' LoadLoginState on a new thread so painting is not held up; later lookups
						' ask the channel synchronously.
						If _LastCheckLoginStatusTime = Nothing Then
							Dim t As New Thread(AddressOf LoadLoginState)
							t.Start()
						Else
							_LoginAccount = Channel.GetChannel().OnGetVirtualDiskAccount(Process.GetCurrentProcess().Id)
						End If
						' The timestamp is set only after the check succeeds, so a throwing
						' channel call is retried on the next lookup.
						_LastCheckLoginStatusTime = Date.UtcNow
					End If
				End If
			Catch
			End Try
			' Failures are swallowed and the cached value, possibly empty, is returned, which
			' makes IsLogin report false.
			Return _LoginAccount
		End Get
	End Property

#End Region

	''' <summary>
	''' The Forms timer ticks on the UI thread, while the System.Timers timer raises Elapsed on a
	''' pool thread unless a SynchronizingObject is set; WithEvents lets Handles clauses bind to
	''' both.
	''' </summary>
	Private WithEvents _MouseTimer As System.Windows.Forms.Timer
	Private WithEvents _ProgressTimer As System.Timers.Timer

	Private WithEvents SearchTextBox As AlphaTextBox

	Private WithEvents SortContextMenuStrip As ContextMenuStrip
	Private WithEvents OrganizeCategoriesToolStripMenuItem As ToolStripMenuItem
	Private WithEvents OptionToolStripMenuItem As ToolStripMenuItem

	Private WithEvents ShortCutContextMenuStrip As ContextMenuStrip
	Private WithEvents ExecuteContextMenuStrip As ContextMenuStrip
	Private WithEvents SettingContextMenuStrip As ContextMenuStrip
	Private WithEvents ShareContextMenuStrip As ContextMenuStrip

	Private WithEvents GestureHelper As GestureHelper

	Private WithEvents PersonalizeAppListProviderToolStripMenuItem As ToolStripMenuItem
	Private WithEvents NetworkProviderToolStripMenuItem As ToolStripMenuItem
	Private WithEvents LocalProviderToolStripMenuItem As ToolStripMenuItem

	Private WithEvents ShortCutLocationContextMenuStrip As ContextMenuStrip
	Private WithEvents DesktopToolStripMenuItem As ToolStripMenuItem
	Private WithEvents StartMenuToolStripMenuItem As ToolStripMenuItem
	Private WithEvents QuickLaunchToolStripMenuItem As ToolStripMenuItem

	Private WithEvents PinToolStripMenuItem As ToolStripMenuItem
	Private WithEvents BrowseToolStripMenuItem As ToolStripMenuItem

	Private WithEvents AppContextMenuStrip As ContextMenuStrip
	Private WithEvents InfoBuyStripMenuItem As ToolStripMenuItem
	Private WithEvents InfoClassificationStripMenuItem As ToolStripMenuItem
	Private WithEvents InfoCollectionStripMenuItem As ToolStripMenuItem

End Class
