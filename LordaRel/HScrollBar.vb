' A horizontal scroll bar whose thumb is the BarPanel control. The thumb's Left position times
' _MinScrollValue gives Value, and the thumb's width shrinks as MaximumValue grows. A thumb move
' raises Move, which sets Value; Value raises ValueChange and places the thumb again. Two timers
' poll the left mouse button, one for dragging the thumb and one for stepping it 20 pixels while
' the track is held.
Imports System.Windows.Forms
Public Class HScrollBar

    Public Event ValueChange As EventHandler
    Private _MaximumValue As Integer
    ''' <summary>
    ''' Value units per pixel of thumb travel; never less than 10.
    ''' </summary>
    Private _MinScrollValue As Integer = 10
    Private _Value As Integer
    Public Sub New()
        Me.InitializeComponent()
    End Sub
    Protected Overridable Sub OnValueChange(ByVal e As System.EventArgs)
        RaiseEvent ValueChange(Me, e)
    End Sub
    Public Property BarColor As Color
        Get
            Return Me.BarPanel.BackColor
        End Get
        Set(ByVal value As Color)
            Me.BarPanel.BackColor = value
        End Set
    End Property
    Public Property MaximumValue As Integer
        Get
            Return Me._MaximumValue
        End Get
        Set(ByVal Value As Integer)
            Me._MaximumValue = Value
            ' Width 250 and Maximum 1000 give 2000 > 1000, so 10 and a thumb 150 wide (100 px
            ' travel × 10). Maximum 5000 gives ceil(5000/200) = 25 and a thumb 50 wide (200 px ×
            ' 25).
            Me._MinScrollValue = If(((Me.Width - 50) * 10) > Me._MaximumValue, 10, Math.Ceiling(Me._MaximumValue / (Me.Width - 50)))
            Me.BarPanel.Width = Me.Width - Math.Ceiling(Me._MaximumValue / Me._MinScrollValue)
            ' Pulls the thumb back inside the track after it widens.
            If Me.BarPanel.Left + Me.BarPanel.Width > Me.Width Then
                Me.BarPanel.Left = Me.Width - Me.BarPanel.Width
            End If
        End Set
    End Property
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
        ' Same recomputation as the MaximumValue setter, so thumb size follows the control's
        ' width.
        Me._MinScrollValue = If(((Me.Width - 50) * 10) > Me._MaximumValue, 10, Math.Ceiling(Me._MaximumValue / (Me.Width - 50)))
        Me.BarPanel.Width = Me.Width - Math.Ceiling(Me._MaximumValue / Me._MinScrollValue)
        If Me.BarPanel.Left + Me.BarPanel.Width > Me.Width Then
            Me.BarPanel.Left = Me.Width - Me.BarPanel.Width
        End If
    End Sub
    Public Property Value As Integer
        Get
            Return Me._Value
        End Get
        Set(ByVal Value As Integer)
            ' Value is clamped to 0..MaximumValue, and ValueChange is raised even when it is
            ' unchanged. Placing the thumb then fires Move, which can snap Value: 15 with 10 units
            ' per pixel gives Left = ceil(1.5) = 2, so Value becomes 20 and the event is raised
            ' again.
            Me._Value = Math.Min(Me._MaximumValue, Math.Max(0, Value))
            Me.OnValueChange(EventArgs.Empty)
            Me.BarPanel.Left = Math.Ceiling(Me._Value / Me._MinScrollValue)
        End Set
    End Property
    Private _MouseX As Integer
    Private Sub BarPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BarPanel.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Keeps the grab offset inside the thumb, so the drag follows the pointer without
            ' jumping.
            Me._MouseX = e.X
            Me.DragMoveTimer.Start()
        End If
    End Sub
    Private Sub BarPanel_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles BarPanel.Move
        Me.Value = Me.BarPanel.Left * Me._MinScrollValue
    End Sub
    ''' <summary>
    ''' Clicks on the thumb go to BarPanel, so this handles presses on the bare track only.
    ''' </summary>
    Private Sub HScrollBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            LargeMoveTimer.Start()
        End If
    End Sub
    Private Sub LargeMoveTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LargeMoveTimer.Tick
        If MouseButtons = Windows.Forms.MouseButtons.Left Then
            Dim X = BarPanel.PointToClient(MousePosition).X()
            If X < 0 AndAlso BarPanel.Left > 0 Then
                If BarPanel.Left >= 20 Then
                    ' Moves 20 pixels toward a pointer left of the thumb, clamped at 0.
                    BarPanel.Left -= 20
                Else
                    BarPanel.Left = 0
                End If
            ElseIf X > BarPanel.Width AndAlso BarPanel.Left + BarPanel.Width < Width Then
                If Width - BarPanel.Left + BarPanel.Width >= 5 Then
                    BarPanel.Left += 20
                Else
                    BarPanel.Left = Width - BarPanel.Width
                End If
            End If
        Else
            LargeMoveTimer.Stop()
        End If
    End Sub
    Private Sub DragMoveTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DragMoveTimer.Tick
        If MouseButtons = Windows.Forms.MouseButtons.Left Then
            ' PointToClient is relative to the moving thumb, so this is the pointer's drift from
            ' the grab point since the last tick.
            Dim DeltaX = BarPanel.PointToClient(MousePosition).X() - Me._MouseX
            If (DeltaX < 0 AndAlso BarPanel.Left > 0) OrElse (DeltaX > 0 AndAlso BarPanel.Left + BarPanel.Width < Width) Then
                ' Keeps the thumb within 0 and Width minus its own width.
                BarPanel.Left = Math.Max(0, Math.Min(Me.Width - BarPanel.Width, BarPanel.Left + DeltaX))
            End If
        Else
            DragMoveTimer.Stop()
        End If
    End Sub


End Class
