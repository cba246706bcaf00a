' Stand-in for the sign-in page of account.example, which FrmWebLogin's browser shows on Windows
' (Mono has no browser engine): it does the page's part and no more. It runs LordaRel's own start
' in this process, in an application domain whose configuration is LordaRel.exe.config, and
' whenever a FrmWebLogin is open it does what the page's script does once the user has typed an
' account and password: it encrypts the UTF-8 text "account:password" with the public key that
' the form's login URL carries and calls the form's SetAuthorize with the hex text, once per form.
' Usage: SignInPage.exe <account:password> [LordaRel's arguments...]
Public Module SignInPage
    <STAThread()>
    Function Main(ByVal Args As String()) As Integer
        Dim Exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LordaRel.exe")
        Dim Domain As AppDomain = AppDomain.CreateDomain("LordaRel", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = Exe & ".config"})
        DirectCast(Domain.CreateInstanceFromAndUnwrap(GetType(Page).Assembly.Location, GetType(Page).FullName), Page).Watch(Args(0))
        Return Domain.ExecuteAssembly(Exe, Args.Skip(1).ToArray)
    End Function

    ''' <summary>
    ''' The page, in LordaRel's domain: it looks for new sign-in windows twice a second.
    ''' </summary>
    Public Class Page
        Inherits MarshalByRefObject
        Private ReadOnly _Answered As New HashSet(Of Form)

        Public Sub Watch(ByVal Account As String)
            Call New Thread(Sub()
                                Do
                                    Thread.Sleep(500)
                                    Try
                                        Answer(Account)
                                    Catch ex As InvalidOperationException
                                        ' A window opened or closed while the list was read; the next look reads it again.
                                    End Try
                                Loop
                            End Sub) With {.IsBackground = True}.Start()
        End Sub

        ''' <summary>
        ''' The key is the serialized RSAParameters that ends the login URL as hex text; the
        ''' answer runs on the form's thread, as the page's script does.
        ''' </summary>
        Private Sub Answer(ByVal Account As String)
            For Each Login As FrmWebLogin In Application.OpenForms.OfType(Of FrmWebLogin).ToArray
                If Not Login.IsHandleCreated OrElse Not _Answered.Add(Login) Then Continue For
                Dim LoginUrl As String = GetType(FrmWebLogin).GetField("LoginUrl", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Login)
                Using RSA As New RSACryptoServiceProvider
                    RSA.ImportParameters(SerializationHelper.Deserialize(IPCCore.Convert.HexStringToByteArray(LoginUrl.Substring(LoginUrl.LastIndexOf("%3d") + 3))))
                    Dim Data As String = IPCCore.Convert.ByteArrayToHexString(RSA.Encrypt(Text.Encoding.UTF8.GetBytes(Account), True))
                    Login.BeginInvoke(Sub()
                                          Login.SetAuthorize(Data)
                                          Console.WriteLine("SetAuthorize({0}): {1}", Account.Split(":"c)(0), If(Login.DialogResult = DialogResult.OK, "accepted, the window closes with OK", "refused, the window stays open"))
                                      End Sub)
                End Using
            Next
        End Sub
    End Class
End Module
