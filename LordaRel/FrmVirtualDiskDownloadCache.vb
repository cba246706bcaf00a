' Tracks download progress per app for a virtual disk cache in a list that shows itself when a new
' entry arrives and hides again once the list empties. UpdateStatus is the one entry point: it
' makes a row keyed by Index the first time that key appears, fills in the progress columns while
' the length is known, and shows a connecting state otherwise. It removes the row once the
' position reaches the length. Each new row also flashes the window through the shared FlashForm
' helper, which wraps the Win32 FlashWindowEx call.
Imports System.Runtime.InteropServices

Public Class FrmVirtualDiskDownloadCache

    ''' <summary>
    ''' Field order and types follow the Win32 FLASHWINFO layout that FlashWindowEx reads by
    ''' reference, so they must not be reordered.
    ''' </summary>
    Private Structure FLASHWINFO
        Dim cbSize As Integer
        Dim hwnd As IntPtr
        Dim dwFlags As FlashType
        Dim uCount As Integer
        Dim dwTimeout As Integer
    End Structure
    Enum FlashType As Integer
        [Stop] = 0
        Caption = 1
        Tray = 2
        All = 3
        Timer = 4
        TimerNotForeground = 12
    End Enum
    Private Declare Function FlashWindowEx Lib "User32" Alias "FlashWindowEx" (ByRef FWInfo As FLASHWINFO) As Integer

    Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        Me.SetIcon()
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Me.Text = My.Resources.UI.VirtualDiskCacheTitle
        Me.AppsListView.Columns(0).Text = My.Resources.UI.Apps
        Me.AppsListView.Columns(1).Text = My.Resources.UI.Download
        Me.AppsListView.Columns(2).Text = My.Resources.UI.Size
        Me.AppsListView.Columns(3).Text = My.Resources.UI.Finish
        Me.AppsListView.Columns(4).Text = My.Resources.UI.Speed
        Me.AppsListView.Columns(5).Text = My.Resources.UI.RemainTime
    End Sub

    ''' <summary>
    ''' The default flags OR All (3) with TimerNotForeground (12), so the caption and taskbar button
    ''' flash until the window comes to the foreground.
    ''' </summary>
    Public Shared Function FlashForm(hwnd As IntPtr, Optional Type As FlashType = FlashType.All Or FlashType.TimerNotForeground, Optional Times As Integer = Integer.MaxValue, Optional Timeout As Integer = 0) As Boolean

        Dim finfo As New FLASHWINFO
        ' FlashWindowEx reads cbSize to learn the structure size, so it is set to the marshalled
        ' size.
        finfo.cbSize = Marshal.SizeOf(finfo)
        finfo.hwnd = hwnd
        finfo.dwFlags = Type
        finfo.uCount = Times
        finfo.dwTimeout = Timeout
        Return FlashWindowEx(finfo) = 0
    End Function

    Public Sub UpdateStatus(Index As String, AppName As String, Position As Long, Length As Long, Speed As Long)
        Dim Item As ListViewItem = Me.AppsListView.Items(Index)
        If Item Is Nothing Then
            ' A finished report for an unknown key adds no row, so a download that completes
            ' before any earlier update never shows the form.
            If Length > 0 AndAlso Position = Length Then Return
            ' The five empty subitems give the six columns named in the constructor, so
            ' SubItems(1) to SubItems(5) stay in range later.
            Item = Me.AppsListView.Items.Add(Index, AppName, 0)
            Item.SubItems.Add(String.Empty)
            Item.SubItems.Add(String.Empty)
            Item.SubItems.Add(String.Empty)
            Item.SubItems.Add(String.Empty)
            Item.SubItems.Add(String.Empty)
            Me.Show()
            FlashForm(Me.Handle, FlashType.All Or FlashType.TimerNotForeground, 5, 0)
        End If
        If Length > 0 AndAlso Position = Length Then
            Item.Remove()
            If Me.AppsListView.Items.Count = 0 Then Me.Hide()
        ElseIf Length > 0 Then
            Item.SubItems(1).Text = GetFileSizeString(Position)
            Item.SubItems(2).Text = GetFileSizeString(Length)
            ' For example, 512 of 2048 bytes gives 0.25, shown as "25%".
            Item.SubItems(3).Text = String.Format("{0:0.#%}", CDbl(Position) / CDbl(Length))
            Item.SubItems(4).Text = String.Format("{0}ps", GetFileSizeString(Speed))
            ' Both values must be positive, so a zero speed never divides; otherwise the last
            ' remaining time shown stays as it was.
            If Position > 0 AndAlso Speed > 0 Then
                ' TimeSpan counts 100-nanosecond ticks, so seconds are multiplied by 10,000,000.
                ' For example, 50,000,000 bytes left at 1,000,000 bytes per second gives 50 s, or
                ' 500,000,000 ticks. The hours count whole days too, so 26 hours show as 26:00:00.
                Dim RemainTime As TimeSpan = New TimeSpan(CLng((Length - Position) / Speed * TimeSpan.TicksPerSecond))
                Item.SubItems(5).Text = String.Format("{0:00}:{1:00}:{2:00}", Int(RemainTime.TotalHours), RemainTime.Minutes, RemainTime.Seconds)
            End If
        Else
            Item.SubItems(1).Text = String.Empty
            Item.SubItems(2).Text = My.Resources.UI.Connecting
            Item.SubItems(3).Text = String.Empty
            Item.SubItems(4).Text = String.Empty
            Item.SubItems(5).Text = String.Empty
        End If
    End Sub
End Class
