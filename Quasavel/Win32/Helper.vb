Imports System.Drawing
Imports System.IO
Imports System.Text

Namespace Quasavel.Win32

    ''' <summary>
    ''' Shell tasks: resource strings and icons, starting programs, shortcut files and DDE.
    ''' </summary>
    Public NotInheritable Class Helper

        ''' <summary>
        ''' A resource reference as the registry holds it: "path,index" (DefaultIcon) or
        ''' "@path,-id" (an indirect string such as FriendlyTypeName).
        ''' </summary>
        Public Class ResourcePath

            Private _Source As String

            Public Sub New(ByVal Path As String, ByVal Index As Integer?)
                Me.Path = Path
                Me.Index = Index
            End Sub

            Public ReadOnly Property Path As String

            ''' <summary>
            ''' The icon index or negative resource id; Nothing when the value names none.
            ''' </summary>
            Public ReadOnly Property Index As Integer?

            ''' <summary>
            ''' Returns Nothing for an empty value. A quoted path loses its quotes.
            ''' </summary>
            Public Shared Function Parse(ByVal Value As String) As ResourcePath
                If String.IsNullOrWhiteSpace(Value) Then Return Nothing
                Dim Text As String = Value.Trim
                If Text.StartsWith("@") Then Text = Text.Substring(1)
                Dim Index As Integer? = Nothing
                Dim Comma As Integer = Text.LastIndexOf(","c)
                Dim Number As Integer
                If Comma >= 0 AndAlso Integer.TryParse(Text.Substring(Comma + 1).Trim, Number) Then
                    Index = Number
                    Text = Text.Substring(0, Comma)
                End If
                Return New ResourcePath(Text.Trim.Trim(""""c), Index) With {._Source = Value.Trim}
            End Function

            ''' <summary>
            ''' The string the reference names: the resource string of an "@path,-id" value, the
            ''' text itself otherwise; Nothing when it cannot be loaded.
            ''' </summary>
            Public Function ExtractString() As String
                Dim Source As String = If(_Source, If(Index Is Nothing, Path, String.Format("{0},{1}", Path, Index)))
                Dim Buffer As New StringBuilder(1024)
                If Shlwapi.SHLoadIndirectString(Source, Buffer, Buffer.Capacity, IntPtr.Zero) < 0 Then Return Nothing
                Return Buffer.ToString
            End Function

        End Class

        ''' <summary>
        ''' Starts the program in its own folder, elevated when RunAs; returns Nothing when it
        ''' cannot be started.
        ''' </summary>
        Public Shared Function RunProcess(ByVal Path As String, Optional ByVal RunAs As Boolean = False) As Process
            Try
                Dim Info As New ProcessStartInfo(Path) With {.UseShellExecute = True, .WorkingDirectory = IO.Path.GetDirectoryName(Path)}
                If RunAs Then Info.Verb = "runas"
                Return Process.Start(Info)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Writes a shell link (.lnk, MS-SHLLINK): ShellLinkHeader, LinkInfo with the target's
        ''' local path, then the working folder, arguments and icon as StringData.
        ''' </summary>
        Public Shared Sub CreateShortCut(ByVal LinkPath As String, ByVal TargetPath As String, ByVal Arguments As String, ByVal WorkingDirectory As String, ByVal IconPath As String, ByVal IconIndex As Integer)
            Const HasLinkInfo As Integer = &H2, HasWorkingDir As Integer = &H10, HasArguments As Integer = &H20, HasIconLocation As Integer = &H40, IsUnicode As Integer = &H80
            Dim Strings As String() = {WorkingDirectory, Arguments, IconPath}
            Dim StringFlags As Integer() = {HasWorkingDir, HasArguments, HasIconLocation}
            Dim Flags As Integer = HasLinkInfo Or IsUnicode
            For i As Integer = 0 To Strings.Length - 1
                If Not String.IsNullOrEmpty(Strings(i)) Then Flags = Flags Or StringFlags(i)
            Next

            Using Stream As New MemoryStream, Writer As New BinaryWriter(Stream)
                ' ShellLinkHeader
                Writer.Write(&H4C)
                Writer.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray)
                Writer.Write(Flags)
                Dim Target As New FileInfo(TargetPath)
                If Target.Exists Then
                    Writer.Write(CInt(Target.Attributes))
                    Writer.Write(Target.CreationTimeUtc.ToFileTimeUtc)
                    Writer.Write(Target.LastAccessTimeUtc.ToFileTimeUtc)
                    Writer.Write(Target.LastWriteTimeUtc.ToFileTimeUtc)
                    Writer.Write(CUInt(Target.Length And &HFFFFFFFFL))
                Else
                    Writer.Write(New Byte(31) {})
                End If
                Writer.Write(IconIndex)
                Writer.Write(1) ' SW_SHOWNORMAL
                Writer.Write(New Byte(11) {}) ' HotKey, Reserved1-3

                ' LinkInfo: header (with Unicode offsets), VolumeID of a fixed drive with an
                ' empty label, LocalBasePath and an empty CommonPathSuffix, ANSI then Unicode.
                Dim AnsiPath As Byte() = Encoding.Default.GetBytes(TargetPath & vbNullChar)
                Dim UnicodePath As Byte() = Encoding.Unicode.GetBytes(TargetPath & vbNullChar)
                Const HeaderSize As Integer = &H24, VolumeIDSize As Integer = &H11
                Dim LocalBasePathOffset As Integer = HeaderSize + VolumeIDSize
                Dim CommonPathSuffixOffset As Integer = LocalBasePathOffset + AnsiPath.Length
                Dim LocalBasePathOffsetUnicode As Integer = CommonPathSuffixOffset + 1
                Dim CommonPathSuffixOffsetUnicode As Integer = LocalBasePathOffsetUnicode + UnicodePath.Length
                Writer.Write(CommonPathSuffixOffsetUnicode + 2)
                Writer.Write(HeaderSize)
                Writer.Write(1) ' VolumeIDAndLocalBasePath
                Writer.Write(HeaderSize)
                Writer.Write(LocalBasePathOffset)
                Writer.Write(0) ' no CommonNetworkRelativeLink
                Writer.Write(CommonPathSuffixOffset)
                Writer.Write(LocalBasePathOffsetUnicode)
                Writer.Write(CommonPathSuffixOffsetUnicode)
                Writer.Write(VolumeIDSize)
                Writer.Write(3) ' DRIVE_FIXED
                Writer.Write(0) ' serial number
                Writer.Write(&H10) ' VolumeLabelOffset
                Writer.Write(CByte(0))
                Writer.Write(AnsiPath)
                Writer.Write(CByte(0))
                Writer.Write(UnicodePath)
                Writer.Write(CShort(0))

                ' StringData: a character count, then UTF-16 without terminator.
                For Each Value As String In Strings
                    If Not String.IsNullOrEmpty(Value) Then
                        Writer.Write(CUShort(Value.Length))
                        Writer.Write(Encoding.Unicode.GetBytes(Value))
                    End If
                Next

                Writer.Write(0) ' TerminalBlock
                Writer.Flush()
                File.WriteAllBytes(LinkPath, Stream.ToArray)
            End Using
        End Sub

        ''' <summary>
        ''' Opens a file as the shell does for a ddeexec verb: sends Command to the running
        ''' Application on Topic; when none answers, starts ProcessInfo and sends Ifexec (or
        ''' Command when Ifexec is empty). Returns whether the server took the command.
        ''' </summary>
        Public Shared Function OpenFileDDE(ByVal ProcessInfo As ProcessStartInfo, ByVal Command As String, ByVal Application As String, ByVal Topic As String, ByVal Ifexec As String) As Boolean
            If String.IsNullOrEmpty(Application) Then Application = Path.GetFileNameWithoutExtension(ProcessInfo.FileName)
            If String.IsNullOrEmpty(Topic) Then Topic = "System"
            Dim Callback As User32.DdeCallback = Function(uType, uFmt, hconv, hsz1, hsz2, hdata, dwData1, dwData2) IntPtr.Zero
            Dim Instance As Integer
            If User32.DdeInitialize(Instance, Callback, User32.APPCMD_CLIENTONLY, 0) <> 0 Then Return False
            Dim hszApplication As IntPtr = User32.DdeCreateStringHandle(Instance, Application, User32.CP_WINUNICODE)
            Dim hszTopic As IntPtr = User32.DdeCreateStringHandle(Instance, Topic, User32.CP_WINUNICODE)
            Try
                Dim Conversation As IntPtr = User32.DdeConnect(Instance, hszApplication, hszTopic, IntPtr.Zero)
                If Conversation = IntPtr.Zero Then
                    Using p As Process = Process.Start(ProcessInfo)
                        If p IsNot Nothing Then p.WaitForInputIdle(30000)
                    End Using
                    If Not String.IsNullOrEmpty(Ifexec) Then Command = Ifexec
                    Conversation = User32.DdeConnect(Instance, hszApplication, hszTopic, IntPtr.Zero)
                    If Conversation = IntPtr.Zero Then Return False
                End If
                Try
                    Dim Data As Byte() = Encoding.Unicode.GetBytes(Command & vbNullChar)
                    Dim Result As IntPtr
                    Return User32.DdeClientTransaction(Data, Data.Length, Conversation, IntPtr.Zero, 0, User32.XTYP_EXECUTE, 10000, Result) <> IntPtr.Zero
                Finally
                    User32.DdeDisconnect(Conversation)
                End Try
            Finally
                User32.DdeFreeStringHandle(Instance, hszApplication)
                User32.DdeFreeStringHandle(Instance, hszTopic)
                User32.DdeUninitialize(Instance)
                GC.KeepAlive(Callback)
            End Try
        End Function

        ''' <summary>
        ''' The icon at Index (or resource id, when negative) of an executable, library or icon
        ''' file; Nothing when there is none.
        ''' </summary>
        Public Shared Function ExtractIcon(ByVal Path As String, ByVal Index As Integer) As Icon
            Dim hIcon As IntPtr
            Shell32.ExtractIconEx(Path, Index, hIcon, IntPtr.Zero, 1)
            If hIcon = IntPtr.Zero Then Return Nothing
            Try
                Return DirectCast(Icon.FromHandle(hIcon).Clone, Icon)
            Finally
                User32.DestroyIcon(hIcon)
            End Try
        End Function

    End Class

End Namespace
