' Stand-in for the exception collection web service of live.quasavel.com (operations Add and
' AddDebugLog), which LordaRel's Web.CollectionExceptionSoapClient calls: SOAP 1.1 over HTTP on
' 127.0.0.1 (HttpListener). Each Add report is stored in its own folder (Message.txt,
' Exception.txt, Exception.bin); each AddDebugLog line is appended to DebugLog.txt.
Imports System.IO
Imports System.Net
Imports System.Text

Module Program
    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly Live As XNamespace = "https://live.quasavel.com/"

    ''' <summary>
    ''' Arguments: the address to serve (default http://127.0.0.1:47180/CollectionException.asmx/)
    ''' and the folder for the reports (default Reports).
    ''' </summary>
    Sub Main(ByVal Args As String())
        Dim Prefix As String = If(Args.Length > 0, Args(0), "http://127.0.0.1:47180/CollectionException.asmx/")
        Dim Folder As String = Path.GetFullPath(If(Args.Length > 1, Args(1), "Reports"))
        Directory.CreateDirectory(Folder)
        Using Listener As New HttpListener
            Listener.Prefixes.Add(Prefix)
            Listener.Start()
            Console.WriteLine("Exception service at {0}, reports in {1}", Prefix, Folder)
            Do
                Dim Context As HttpListenerContext = Listener.GetContext()
                Dim Operation As XElement = XDocument.Load(Context.Request.InputStream).Root.Element(Soap + "Body").Elements().First()
                Select Case Operation.Name.LocalName
                    Case "Add"
                        Dim Report As String = Path.Combine(Folder, DateTime.Now.ToString("yyyyMMdd-HHmmss-fffffff"))
                        Directory.CreateDirectory(Report)
                        File.WriteAllText(Path.Combine(Report, "Message.txt"), CStr(Operation.Element(Live + "Message")))
                        File.WriteAllText(Path.Combine(Report, "Exception.txt"), CStr(Operation.Element(Live + "Exception")))
                        File.WriteAllBytes(Path.Combine(Report, "Exception.bin"), System.Convert.FromBase64String(If(CStr(Operation.Element(Live + "ex")), String.Empty)))
                        Console.WriteLine("Report {0}: {1}", Report, CStr(Operation.Element(Live + "Message")))
                    Case "AddDebugLog"
                        File.AppendAllText(Path.Combine(Folder, "DebugLog.txt"), CStr(Operation.Element(Live + "Log")) & vbLf)
                End Select
                Dim Reply As New XDocument(New XElement(Soap + "Envelope", New XElement(Soap + "Body", New XElement(Live + (Operation.Name.LocalName & "Response")))))
                Dim Data As Byte() = Encoding.UTF8.GetBytes(Reply.ToString(SaveOptions.DisableFormatting))
                Context.Response.ContentType = "text/xml; charset=utf-8"
                Context.Response.OutputStream.Write(Data, 0, Data.Length)
                Context.Response.Close()
            Loop
        End Using
    End Sub
End Module
