Imports System.Text

Imports Quasavel.Win32
Imports Quasavel.Win32.Shell32
Imports System.Runtime.InteropServices


Partial Public Class PropertySheetControl

    Private hWin32Dlg As System.IntPtr

    Private _MaxWidth As Integer
    Private _MaxHeight As Integer


    'the Win32 structure
    Private PSP As PROPSHEETPAGE

    ''' <summary>
    ''' Holds each control from GetPropSheetPage until PSPCB_RELEASE, so it and the callback
    ''' delegates stored in its PSP stay reachable while native code can still call them.
    ''' </summary>
    Private Shared _AvailableList As New List(Of PropertySheetControl)

    Public Interface IApplyPropertySheet
        Sub Apply()
    End Interface

    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Set after the first PSN_APPLY, so the hosted control's Apply runs at most once per page.
    ''' </summary>
    Private _Saved As Boolean

    'create our managed wrapper for a UserControl
    Public Sub New(ByVal Control As UserControl)


        InitializeComponent()

        'the control needs to be hidden until it paints itself
        Control.Visible = False

        Me.Controls.Add(Control)
        ' The 5-pixel offset pairs with the minus 10 in the Paint handler, leaving a 5-pixel
        ' margin on every side.
        Control.Location = New Point(5, 5)

    End Sub

    Public Function GetPropSheetPage(ByVal Title As String) As PROPSHEETPAGE
        SyncAdd(_AvailableList, Me)

        PSP = New PROPSHEETPAGE()
        With PSP
            .dwSize = Marshal.SizeOf(PSP)
            .hInstance = IntPtr.Zero
            ' PSP_DLGINDIRECT makes pszTemplate point to an in-memory template rather than name a
            ' resource, which is why hInstance can be zero.
            .dwFlags = Quasavel.Win32.PSP.PSP_USECALLBACK Or Quasavel.Win32.PSP.PSP_USETITLE Or Quasavel.Win32.PSP.PSP_DLGINDIRECT
            .pszTemplate = GetTemplate()
            .lParam = IntPtr.Zero
            .pszTitle = Title
            .hIcon = IntPtr.Zero

            .pfnDlgProc = AddressOf PropPageDialogProc
            .pfnCallback = AddressOf PropSheetPageProc
        End With

        Return PSP
    End Function

    ''' <summary>
    ''' Creates a template for a Win32 dialog; used for the creation
    ''' of property sheets.
    ''' </summary>
    Private Function GetTemplate() As IntPtr
        'create our basic template
        Dim t As New DLGTEMPLATE()
        t.style = Quasavel.Win32.DS.DS_SETFONT
        t.fontPointSize = 8

        ' The trailing space only reserves two bytes; they are overwritten with the UTF-16
        ' terminator, giving "MS Shell Dlg" followed by a null.
        Dim fontName As Byte() = Encoding.Unicode.GetBytes("MS Shell Dlg ")

        'null-terminate
        fontName(fontName.Length - 2) = 0
        fontName(fontName.Length - 1) = 0

        'marshal the structure and slap on the font name
        Dim templateSize As Integer = Marshal.SizeOf(t)

        Dim ptrDlgTemplate As IntPtr = Marshal.AllocHGlobal(templateSize + fontName.Length)
        Marshal.StructureToPtr(t, ptrDlgTemplate, False)

        'append the font name after what we just marshaled
        Marshal.Copy(fontName, 0, New System.IntPtr(ptrDlgTemplate.ToInt64() + templateSize), fontName.Length)

        'all done; the control is now ready to be used in the propertysheet
        Return ptrDlgTemplate
    End Function

    Public Function PropSheetPageProc(ByVal hWnd As IntPtr, ByVal uMsg As PSPCB, ByRef PSP As PROPSHEETPAGE) As UInteger
        Select Case uMsg
            Case PSPCB.PSPCB_RELEASE
                'release memory: the dialog template from GetTemplate, and this control
                Marshal.FreeHGlobal(PSP.pszTemplate)
                SyncRemove(_AvailableList, Me)
                Dispose()
                Exit Select
            Case PSPCB.PSPCB_CREATE
                'most of the time we simply return 1, however it is possible
                'to return 0 to simply forgo creation of the page
                Return 1
        End Select

        Return 0
    End Function

    ''' <summary>
    ''' This handles the "WM_NOTIFY" events
    ''' </summary>
    Public Function PropPageDialogProc(ByVal hwndDlg As IntPtr, ByVal msg As WindowMessages, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
        Dim result As Integer
        Select Case msg
            Case WindowMessages.WM_INITDIALOG
                hWin32Dlg = hwndDlg
                ' Reparents this managed control into the Win32 page so it draws inside the sheet;
                ' returning True lets the dialog set the default focus.
                User32.SetParent(Me.Handle, hWin32Dlg)

                Return True

            Case WindowMessages.WM_PAINT
                Return False

            Case WindowMessages.WM_NOTIFY
                If OnNotify(wParam, lParam, result) Then
                    ' Index 0 is DWL_MSGRESULT, where a dialog procedure leaves the return value
                    ' for a notification.
                    User32.SetWindowLong(hWin32Dlg, 0, result)
                End If

            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Processes WM_NOTIFY messages. This method is called from PropPageDialogProc.
    ''' </summary>
    ''' <param name="wParam"></param>
    ''' <param name="lParam"></param>
    ''' <param name="pResult"></param>
    ''' <returns></returns>
    Protected Overridable Function OnNotify(ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef pResult As PSNRET) As Boolean
        Dim nmh As NMHDR = DirectCast(Marshal.PtrToStructure(lParam, GetType(NMHDR)), NMHDR)

        pResult = 0


        'this message is not intended for me
        If nmh.hwndFrom <> hWin32Dlg AndAlso nmh.hwndFrom <> User32.GetParent(hWin32Dlg) Then
            Return False
        End If

        Select Case nmh.code

            Case -200 'PSN_SETACTIVE

                pResult = 0
                Exit Select
            Case -201 'PSN_KILLACTIVE

                pResult = 0
                Exit Select
            Case -202 'PSN_APPLY
                If Not _Saved Then
                    ' The constructor adds exactly one child, the hosted control; Apply is called
                    ' only if it implements IApplyPropertySheet.
                    If Me.Controls.Count = 1 Then
                        Dim p As IApplyPropertySheet = TryCast(Me.Controls(0), IApplyPropertySheet)
                        If p IsNot Nothing Then
                            p.Apply()
                        End If
                    End If
                    _Saved = True
                End If


                pResult = 0
                Exit Select
            Case -203 'PSN_RESET

                Exit Select
            Case -205 'PSN_HELP

                Exit Select
            Case -206 'PSN_WIZBACK

                Exit Select
            Case -207 'PSN_WIZNEXT

                Exit Select
            Case -208 'PSN_WIZFINISH

                Exit Select
            Case -209 'PSN_QUERYCANCEL

                Exit Select
            Case -212 'PSN_TRANSLATEACCELERATOR

                Exit Select
            Case -213 'PSN_QUERYINITIALFOCUS
                pResult = 0
                Exit Select
            ' Unlisted codes return False, so the dialog procedure reports the message as
            ' unhandled.
            Case Else
                Return False
        End Select

        Return True
    End Function

    Private Sub PropertySheetControl_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint

        Dim SubControl As Control = Me.Controls(0)

        ' Sizes only grow. E.g. a 400 by 300 clip makes the hosted control 390 by 290, and a later
        ' smaller clip leaves it unchanged.
        If _MaxWidth < e.ClipRectangle.Width Then
            _MaxWidth = e.ClipRectangle.Width
            SubControl.Width = _MaxWidth - 10
        End If
        If _MaxHeight < e.ClipRectangle.Height Then
            _MaxHeight = e.ClipRectangle.Height
            SubControl.Height = _MaxHeight - 10
        End If

        ' The hosted control stays hidden until both dimensions have been seen as nonzero.
        If Not SubControl.Visible AndAlso _MaxWidth <> 0 AndAlso _MaxHeight <> 0 Then
            SubControl.Visible = (_MaxWidth <> 0 AndAlso _MaxHeight <> 0)
        End If

    End Sub

    Private Sub RefreshTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshTimer.Tick
        ' Fires every 1000 ms, as set in the designer, and repaints the hosted control.
        If Me.Controls.Count = 1 Then
            Me.Controls(0).Refresh()
        End If
    End Sub


End Class
