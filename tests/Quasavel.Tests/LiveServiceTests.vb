Imports System.IO
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports Xunit
Imports BrasaVik

Public Class LiveServiceTests
    Private Shared Function MD5Of(ByVal Data As Byte()) As Byte()
        Using MD5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create
            Return MD5.ComputeHash(Data)
        End Using
    End Function

    <Fact>
    Public Sub UpdateFileReplacesOnlyMatchingNewFilesAndRecordsFiles()
        Dim Folder As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
        Directory.CreateDirectory(Path.Combine(Folder, "sub"))
        Dim Good As Byte() = {1, 2, 3, 4}, Bad As Byte() = {9, 9, 9}
        File.WriteAllText(Path.Combine(Folder, "a.dll"), "old a")
        File.WriteAllBytes(Path.Combine(Folder, "a.dll.New"), Good)
        File.WriteAllText(Path.Combine(Folder, "sub", "b.dll"), "old b")
        File.WriteAllBytes(Path.Combine(Folder, "sub", "b.dll.New"), Bad)
        File.WriteAllText(Path.Combine(Folder, "c.dll"), "old c")
        File.WriteAllBytes(Path.Combine(Folder, "c.dll.New"), {1, 2, 3, 5})

        Dim List As New FileList With {.Files = {
            New BrasaVik.FileInfo With {.Size = Good.Length, .Checksum = MD5Of(Good), .Files = {"a.dll"}},
            New BrasaVik.FileInfo With {.Size = 4, .Checksum = MD5Of(Bad), .Files = {Path.Combine("sub", "b.dll")}},
            New BrasaVik.FileInfo With {.Size = 4, .Checksum = MD5Of(Good), .Files = {"c.dll"}}}}
        Using Stream As New FileStream(Path.Combine(Folder, "FileList.ini"), FileMode.Create)
            Call New XmlSerializer(GetType(FileList)).Serialize(Stream, List)
        End Using

        LiveService.UpdateFile(Folder, True)

        Assert.Equal(Good, File.ReadAllBytes(Path.Combine(Folder, "a.dll")))
        Assert.False(File.Exists(Path.Combine(Folder, "a.dll.New")))
        Assert.Equal("old b", File.ReadAllText(Path.Combine(Folder, "sub", "b.dll")))
        Assert.True(File.Exists(Path.Combine(Folder, "sub", "b.dll.New")))
        Assert.Equal("old c", File.ReadAllText(Path.Combine(Folder, "c.dll")))
        Dim Files As String() = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Quasavel\Live", "Files", Nothing), String())
        Assert.Equal({Path.Combine(Folder, "a.dll"), Path.Combine(Folder, "sub", "b.dll"), Path.Combine(Folder, "c.dll")}, Files)
    End Sub
End Class
