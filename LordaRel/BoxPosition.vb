Imports Quasavel.Win32

''' <summary>
''' One region FrmAppList draws itself: where it is, how it is drawn, its cursor and what it does
''' with input. A handler left Nothing ignores that input.
''' </summary>
Public Class BoxPosition

    Public ReadOnly GetPosition As Func(Of Rectangle)
    Public ReadOnly Draw As Action(Of Graphics, Rectangle, Rectangle)
    ''' <summary>
    ''' The box is repainted when the pointer enters or leaves it.
    ''' </summary>
    Public ReadOnly RepaintOnHover As Boolean
    ''' <summary>
    ''' The box is repainted when a button goes down or up in it, and while the pointer moves in
    ''' it: its look follows the pointer within it.
    ''' </summary>
    Public ReadOnly RepaintOnPress As Boolean
    ''' <summary>
    ''' Shown while the pointer is over the box; Nothing leaves the default cursor.
    ''' </summary>
    Public ReadOnly Cursor As Cursor
    Public ReadOnly MouseDown As Action(Of MouseEventArgs)
    ''' <summary>
    ''' Moves with a button held after a press in a box that captures the mouse.
    ''' </summary>
    Public ReadOnly MouseDrag As Action(Of MouseEventArgs)
    Public ReadOnly MouseUp As Action(Of MouseEventArgs)
    Public ReadOnly MouseWheel As Action(Of MouseEventArgs)
    Public ReadOnly MouseMove As Action(Of MouseEventArgs)
    Public ReadOnly MouseEnter As Action(Of EventArgs)
    Public ReadOnly MouseLeave As Action(Of EventArgs)
    Public ReadOnly KeyDown As Action(Of KeyEventArgs)
    Public ReadOnly KeyPress As Action(Of KeyPressEventArgs)
    Public ReadOnly KeyUp As Action(Of KeyEventArgs)
    ''' <summary>
    ''' A left press and release both inside the box.
    ''' </summary>
    Public ReadOnly Click As Action(Of EventArgs)
    Public ReadOnly DoubleClick As Action(Of EventArgs)
    ''' <summary>
    ''' After a press in the box, moves and the release go to it wherever the pointer is.
    ''' </summary>
    Public ReadOnly Capture As Boolean
    Public ReadOnly Pan As Action(Of GestureHelper.PanEventArgs)

    ''' <summary>
    ''' Whether the pointer was inside the box at the last move.
    ''' </summary>
    Public IsMouseOn As Boolean

    ''' <summary>
    ''' The box a button went down in, until it goes up.
    ''' </summary>
    Public Shared Pressed As BoxPosition
    ''' <summary>
    ''' The box keys go to: the last one pressed that takes keys.
    ''' </summary>
    Public Shared Focused As BoxPosition

    Public Sub New(ByVal GetPosition As Func(Of Rectangle), ByVal Draw As Action(Of Graphics, Rectangle, Rectangle),
                   ByVal RepaintOnHover As Boolean, ByVal RepaintOnPress As Boolean, ByVal Cursor As Cursor,
                   ByVal MouseDown As Action(Of MouseEventArgs), ByVal MouseDrag As Action(Of MouseEventArgs),
                   ByVal MouseUp As Action(Of MouseEventArgs), ByVal MouseWheel As Action(Of MouseEventArgs),
                   ByVal MouseMove As Action(Of MouseEventArgs), ByVal MouseEnter As Action(Of EventArgs),
                   ByVal MouseLeave As Action(Of EventArgs), ByVal KeyDown As Action(Of KeyEventArgs),
                   ByVal KeyPress As Action(Of KeyPressEventArgs), ByVal KeyUp As Action(Of KeyEventArgs),
                   ByVal Click As Action(Of EventArgs), Optional ByVal DoubleClick As Action(Of EventArgs) = Nothing,
                   Optional ByVal Capture As Boolean = False, Optional ByVal Pan As Action(Of GestureHelper.PanEventArgs) = Nothing)
        Me.GetPosition = GetPosition
        Me.Draw = Draw
        Me.RepaintOnHover = RepaintOnHover
        Me.RepaintOnPress = RepaintOnPress
        Me.Cursor = Cursor
        Me.MouseDown = MouseDown
        Me.MouseDrag = MouseDrag
        Me.MouseUp = MouseUp
        Me.MouseWheel = MouseWheel
        Me.MouseMove = MouseMove
        Me.MouseEnter = MouseEnter
        Me.MouseLeave = MouseLeave
        Me.KeyDown = KeyDown
        Me.KeyPress = KeyPress
        Me.KeyUp = KeyUp
        Me.Click = Click
        Me.DoubleClick = DoubleClick
        Me.Capture = Capture
        Me.Pan = Pan
    End Sub

    ''' <summary>
    ''' True when the box takes keys.
    ''' </summary>
    Public ReadOnly Property HasKeys As Boolean
        Get
            Return KeyDown IsNot Nothing OrElse KeyPress IsNot Nothing OrElse KeyUp IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Forgets the pressed and focused boxes, before the boxes are made anew.
    ''' </summary>
    Public Shared Sub Clear()
        Pressed = Nothing
        Focused = Nothing
    End Sub

End Class
