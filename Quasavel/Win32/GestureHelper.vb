Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing

Namespace Quasavel.Win32

    ''' <summary>
    ''' Turns the WM_GESTURE pan messages of a window into Pan events. The window hands its
    ''' messages to WndProc.
    ''' </summary>
    Public Class GestureHelper

        Private Const GID_PAN As Integer = 4

        Public Class PanEventArgs
            Inherits EventArgs

            Public Sub New(ByVal Point As Point)
                Me.Point = Point
            End Sub

            ''' <summary>
            ''' The touch point in screen coordinates.
            ''' </summary>
            Public ReadOnly Property Point As Point
        End Class

        Public Event Pan As EventHandler(Of PanEventArgs)

        Private ReadOnly _Control As Control

        Public Sub New(ByVal Control As Control)
            _Control = Control
        End Sub

        ''' <summary>
        ''' Raises Pan for a WM_GESTURE pan message; returns True when the message was handled.
        ''' </summary>
        Public Function WndProc(ByRef m As Message) As Boolean
            If m.Msg <> WindowMessages.WM_GESTURE Then Return False
            Dim Info As New GESTUREINFO
            Info.cbSize = Marshal.SizeOf(Info)
            If Not User32.GetGestureInfo(m.LParam, Info) Then Return False
            ' Other gestures go on to DefWindowProc, which closes their handle.
            If Info.dwID <> GID_PAN Then Return False
            RaiseEvent Pan(_Control, New PanEventArgs(New Point(Info.x, Info.y)))
            User32.CloseGestureInfoHandle(m.LParam)
            m.Result = IntPtr.Zero
            Return True
        End Function

    End Class

End Namespace
