Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Named File only when serialized alone; inside FileList each entry is a FileInfo element
''' holding File children.
''' </summary>
<XmlRoot("File")>
Public Class FileInfo
    <XmlAttribute()>
    Public Property Size() As Long
    <XmlAttribute()>
    Public Property Checksum As Byte()
    <XmlElement("File")>
    Public Property Files As String()
End Class

<XmlRoot()>
Public Class FileList
    <XmlAttribute()>
    Public Property DefaultExecutable As String
    <XmlElement("FileInfo")>
    Public Property Files As FileInfo()
End Class

''' <summary>
''' The Windows service "Quasavel Live". At start it brings its install folder up to date from
''' FileList.ini.
''' </summary>
Public Class LiveService
    Inherits ServiceProcess.ServiceBase

    Public Sub New()
        ServiceName = "Quasavel Live"
    End Sub

    Public Shared Sub Main()
        ServiceProcess.ServiceBase.Run(New LiveService)
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        UpdateFile(My.Computer.FileSystem.GetParentPath(Reflection.Assembly.GetExecutingAssembly.Location), False)
    End Sub

    ''' <summary>
    ''' Replaces each file listed in Path\FileList.ini by its "name.New" companion when the
    ''' companion's size and MD5 checksum match the list. Installing also records every listed
    ''' path as the Files value under HKLM\Software\Quasavel\Live, which the uninstaller deletes.
    ''' </summary>
    Public Shared Sub UpdateFile(ByVal Path As String, ByVal Installing As Boolean)
        Dim List As FileList
        Using Stream As New FileStream(IO.Path.Combine(Path, "FileList.ini"), FileMode.Open, FileAccess.Read)
            List = CType(New XmlSerializer(GetType(FileList)).Deserialize(Stream), FileList)
        End Using

        Dim Installed As New List(Of String)
        For Each Info As FileInfo In If(List.Files, New FileInfo() {})
            For Each Name As String In If(Info.Files, New String() {})
                Dim File As String = IO.Path.Combine(Path, Name)
                Installed.Add(File)

                Dim NewFile As String = String.Format("{0}.New", File)
                If Not IO.File.Exists(NewFile) OrElse New IO.FileInfo(NewFile).Length <> Info.Size Then Continue For
                Using MD5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create, Stream As New FileStream(NewFile, FileMode.Open, FileAccess.Read)
                    If Info.Checksum Is Nothing OrElse Not MD5.ComputeHash(Stream).SequenceEqual(Info.Checksum) Then Continue For
                End Using

                If IO.File.Exists(File) Then IO.File.Delete(File)
                IO.File.Move(NewFile, File)
            Next
        Next

        If Installing Then
            Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Quasavel\Live")
                Key.SetValue("Files", Installed.ToArray, Microsoft.Win32.RegistryValueKind.MultiString)
            End Using
        End If
    End Sub
End Class
