' Runs a web login page in an embedded browser and hands the result to the IPC channel. Each form
' makes its own RSA key pair and puts the public key, hex-encoded, into the page's return URL.
' Page script then calls SetAuthorize through ObjectForScripting with hex ciphertext. That
' ciphertext is decrypted and passed to the channel, and success closes the form with OK. Login
' shows the form on its own STA thread and blocks until it closes. After each page load, a timer
' grows the window to fit the content and centres it.
Imports Quasavel.IPCCore
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Security.Cryptography
<ComVisible(True)>
Public Class FrmWebLogin
    Private ReadOnly _RSA As New RSACryptoServiceProvider(2048)
    ''' <summary>
    ''' Field initializers run in declaration order, so _RSA already exists here;
    ''' ExportParameters(False) puts only the public half of the key into the URL.
    ''' </summary>
    Private ReadOnly LoginUrl As String = "https://account.example/uilogin.aspx?returnurl=https%3a%2f%2faccount.example%2fProxyCommand.aspx%3fC%3dUILogin%26P%3d" + _
                Convert.ByteArrayToHexString(SerializationHelper.Serialize(_RSA.ExportParameters(False)))
    Public Sub SetAuthorize(ByVal Data As String)
        Dim ServiceChannel As Channel = Channel.GetChannel()
        ' Decrypt with True uses OAEP padding, and the current process id tells the channel which
        ' process logged in; if OnUILogin returns False the form stays open.
        If ServiceChannel.OnUILogin(Process.GetCurrentProcess().Id, _RSA.Decrypt(Convert.HexStringToByteArray(Data), True)) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Uri.ToString normally returns an unescaped form, which would decode the escaped return URL;
    ''' returning OriginalString keeps it exactly as written.
    ''' </summary>
    Private Class OriginalStringUri
        Inherits Uri
        Public Sub New(ByVal UriString As String)
            MyBase.New(UriString)
        End Sub
        Public Overrides Function ToString() As String
            Return OriginalString
        End Function
    End Class
    Public Sub New()
        Me.InitializeComponent()
        Me.SetIcon()
        Me.Text = Resource.My.Resources.UI.WebLoginText
        ' With a zero handle the option applies to the whole process, so session cookies from this
        ' login are not persisted.
        Win32.WinINet.InternetSetOption(0, _
            Win32.InternetOption.INTERNET_OPTION_SUPPRESS_BEHAVIOR, _
            Win32.InternetSuppress.INTERNET_SUPPRESS_COOKIE_PERSIST, _
            Marshal.SizeOf(GetType(Integer)))
        ' Exposes this form's public members, including SetAuthorize, to page script as
        ' window.external, which needs the ComVisible attribute on the class.
        WebBrowser.ObjectForScripting = Me
        WebBrowser.Navigate(New OriginalStringUri(LoginUrl), _
            String.Empty, _
            Nothing, _
            "X-Agent: LordaRel" & vbCrLf _
            )

    End Sub

    Private Sub ResizeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResizeTimer.Tick
        If WebBrowser.Document IsNot Nothing Then
            ' The timer keeps resizing on each tick until ResizeWindow stops it.
            ResizeWindow()
            Relocate()
        Else
            Me.Close()
        End If
    End Sub
    Private Sub Relocate()
        Dim RectArea As Rectangle = Screen.GetWorkingArea(Me)
        ' With a working area 1040 high and a form 400 high, Top becomes area top plus 320.
        Me.Top = RectArea.Top + (RectArea.Height - Me.Height) / 2
        Me.Left = RectArea.Left + (RectArea.Width - Me.Width) / 2
    End Sub
    ''' <summary>
    ''' Asking for a scroll offset of 1000 is clamped by the browser to the real overflow, so a
    ''' nonzero result means the content is larger than the view. The window grows by that overflow
    ''' until none is left, or falls back to 80% of the working area and stops the timer.
    ''' </summary>
    Private Sub ResizeWindow(ByVal Element As mshtml.IHTMLElement2)
        With Element
            .scrollTop = 1000
            .scrollLeft = 1000
            If .scrollTop > 0 OrElse .scrollLeft > 0 Then
                Dim RectArea As Rectangle = Screen.GetWorkingArea(Me)
                While .scrollLeft > 0
                    Me.Width += .scrollLeft
                    If Me.Width > RectArea.Width Then
                        Me.Width = RectArea.Width * 0.8
                        .scrollLeft = 0
                        ResizeTimer.Stop()
                    End If
                End While
                While .scrollTop > 0
                    Me.Height += .scrollTop
                    If Me.Height > RectArea.Height Then
                        Me.Height = RectArea.Height * 0.8
                        .scrollTop = 0
                        ResizeTimer.Stop()
                    End If
                End While
                ' Narrows one pixel at a time while the content width equals the browser width,
                ' then restores the last pixel.
                Do
                    Me.Width -= 1
                Loop While .scrollWidth = WebBrowser.Width
                Me.Width += 1
            End If
        End With
    End Sub
    Private Sub ResizeWindow()
        ' Body and documentElement are both tried, since the document's rendering mode decides
        ' which of them scrolls.
        ResizeWindow(CType(WebBrowser.Document.Body.DomElement, mshtml.IHTMLElement2))
        ResizeWindow(CType(DirectCast(WebBrowser.Document.DomDocument, mshtml.IHTMLDocument3).documentElement, mshtml.IHTMLElement2))
    End Sub
    Private Sub WebBrowser_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser.DocumentCompleted
        ' Starting from 100x100 lets the grow pass fit each new page from a small size.
        Me.Width = 100
        Me.Height = 100
        ResizeTimer.Start()
    End Sub
    Private Sub WebBrowser_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowser.Navigating
        ResizeTimer.Stop()
    End Sub

    Private Sub FrmWebLogin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any close without a successful SetAuthorize reports Cancel, so Login returns False.
        If Me.DialogResult = Windows.Forms.DialogResult.None Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub
    ''' <summary>
    ''' Takes Object to fit ParameterizedThreadStart; slot 0 of the shared array carries the dialog
    ''' result back to Login.
    ''' </summary>
    Private Shared Sub ShowLogin(ByVal ResultObj As Object)
        Dim Result As Object() = ResultObj
        Using LoginForm As New FrmWebLogin()
            Result(0) = LoginForm.ShowDialog()
        End Using
    End Sub
    Public Shared Function Login() As Boolean
        Dim Result As Object() = {Nothing}
        Dim LoginThread As New Thread(AddressOf ShowLogin)
        ' The WebBrowser control needs an STA thread, and Join blocks the caller until the dialog
        ' has closed.
        LoginThread.SetApartmentState(ApartmentState.STA)
        LoginThread.Start(Result)
        LoginThread.Join()
        Return Result(0) = Windows.Forms.DialogResult.OK
    End Function
End Class
