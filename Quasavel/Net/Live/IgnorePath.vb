Namespace Quasavel.Net.Live
    ''' <summary>
    ''' Paths Quasavel Live never shares: the system folders (Windows, program files, program
    ''' data, the user's application data).
    ''' </summary>
    Public NotInheritable Class IgnorePath
        Private Sub New()
        End Sub

        Private Shared ReadOnly Folders As Environment.SpecialFolder() = {
            Environment.SpecialFolder.Windows,
            Environment.SpecialFolder.ProgramFiles,
            Environment.SpecialFolder.ProgramFilesX86,
            Environment.SpecialFolder.CommonApplicationData,
            Environment.SpecialFolder.ApplicationData,
            Environment.SpecialFolder.LocalApplicationData}

        ''' <summary>
        ''' Whether Path is one of the system folders, ignoring case and a trailing "\"; with
        ''' IncludeSubFolders also whether it lies anywhere below one, so "C:\Windows\Temp" is
        ''' ignored too.
        ''' </summary>
        Public Shared Function IsIgnore(ByVal Path As String, ByVal IncludeSubFolders As Boolean) As Boolean
            Dim Target As String = Path.TrimEnd("\"c)
            For Each Folder As Environment.SpecialFolder In Folders
                Dim Ignored As String = Environment.GetFolderPath(Folder).TrimEnd("\"c)
                If Ignored.Length = 0 Then Continue For
                If Target.Equals(Ignored, StringComparison.OrdinalIgnoreCase) OrElse
                    (IncludeSubFolders AndAlso Target.StartsWith(Ignored & "\", StringComparison.OrdinalIgnoreCase)) Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
