' Forwards shell-extension requests to a shared IPC channel from Quasavel.IPCCore, one shared
' method per request, each calling the matching On... method on that channel. Each method makes at
' most two attempts: if the first call throws, the shared channel is replaced with a new one from
' Channel.GetChannel and the call is repeated. If both attempts throw, a generic exception
' carrying a resource message is raised. Sharing lists come back as tuples and are converted into
' the two nested info classes.
Imports Quasavel.IPCCore

Friend Class ChannelHelper

    ''' <summary>
    ''' Created once when the class is first used and shared by every method. Any failed call
    ''' replaces it, so later calls from any method use the replacement rather than the failed
    ''' channel.
    ''' </summary>
    Private Shared _Channel As Channel = Channel.GetChannel()

    ''' <summary>
    ''' Sends the current process id with the request, so the channel receives the calling process's
    ''' id rather than any caller-chosen value.
    ''' </summary>
    Public Shared Sub EnableVirtualDiskDevelopMode()
        ' connectTry takes only the values 0 and 1. The first pass uses the existing channel and
        ' the second uses a freshly obtained one. The caught exception is discarded, so its
        ' details never reach the caller.
        For connectTry As Integer = 0 To 1
            Try
                _Channel.OnEnableVirtualDiskDevelopMode(Process.GetCurrentProcess.Id)
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try

            ' Reached only when the call returned without throwing. Without this exit, the loop
            ' would send the same request a second time.
            Exit Sub
        Next
        ' Reached only after both attempts threw. The caller sees only this resource message, not
        ' the underlying errors.
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Sub
    ''' <summary>
    ''' Same two-attempt pattern as EnableVirtualDiskDevelopMode, sending the current process id.
    ''' </summary>
    Public Shared Sub DisableVirtualDiskDevelopMode()
        For connectTry As Integer = 0 To 1
            Try
                _Channel.OnDisableVirtualDiskDevelopMode(Process.GetCurrentProcess.Id)
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try

            Exit Sub
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Sub

    ''' <summary>
    ''' The Return inside Try leaves the loop on success, so functions need no Exit statement. The
    ''' result is passed back from OnRenameFolder unchanged.
    ''' </summary>
    Public Shared Function RenameFolder(ByVal UserName As String, ByVal SpaceName As String, ByVal FolderId As Guid, ByVal FolderName As String) As Channel.SetNewSharingEventArgs.ResultType
        For connectTry As Integer = 0 To 1
            Try
                Return _Channel.OnRenameFolder(UserName, SpaceName, FolderId, FolderName)
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Function
    ''' <summary>
    ''' NewFolderId is passed ByRef into OnCreateNewFolder, so a value that call assigns reaches
    ''' this method's caller.
    ''' </summary>
    Public Shared Function CreateNewFolder(ByVal UserName As String, ByVal SpaceName As String, ByVal FolderId As Guid, ByVal FolderName As String, ByRef NewFolderId As Guid) As Channel.SetNewSharingEventArgs.ResultType
        For connectTry As Integer = 0 To 1
            Try
                Return _Channel.OnCreateNewFolder(UserName, SpaceName, FolderId, FolderName, NewFolderId)
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Function
    ''' <summary>
    ''' Paths and the jagged Folders array are forwarded unchanged. The result type is the same one
    ''' returned by RenameFolder and CreateNewFolder.
    ''' </summary>
    Public Shared Function NewSharing(ByVal Paths() As String, ByVal Folders()() As Object) As Channel.SetNewSharingEventArgs.ResultType
        For connectTry As Integer = 0 To 1
            Try
                Return _Channel.OnSetNewSharing(Paths, Folders)
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Function
    ''' <summary>
    ''' Returns the jagged array exactly as OnGetCanAddSharingFolders produces it, with no
    ''' conversion.
    ''' </summary>
    Public Shared Function GetCanAddSharingFolder(ByVal Paths() As String) As Object()()
        For connectTry As Integer = 0 To 1
            Try
                Return _Channel.OnGetCanAddSharingFolders(Paths)
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Function
    ''' <summary>
    ''' DirectoryExists is evaluated again on each attempt and sent along with the path. It is False
    ''' both for files and for paths that do not exist, so the channel cannot tell those two cases
    ''' apart.
    ''' </summary>
    Public Shared Function CheckPathSharing(ByVal Path As String) As Boolean
        For connectTry As Integer = 0 To 1
            Try
                Return _Channel.OnShellCheckPathSharing(Path, My.Computer.FileSystem.DirectoryExists(Path))
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Function
    ''' <summary>
    ''' Same as CheckPathSharing but forwards to OnShellCheckPathSharingStatus.
    ''' </summary>
    Public Shared Function CheckPathAllSharing(ByVal Path As String) As Boolean
        For connectTry As Integer = 0 To 1
            Try
                Return _Channel.OnShellCheckPathSharingStatus(Path, My.Computer.FileSystem.DirectoryExists(Path))
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Function
    Public Shared Function GetNewSharingKey(ByVal Paths() As String) As String
        For connectTry As Integer = 0 To 1
            Try
                Return _Channel.OnShellNewSharing(Paths)
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Function
    ''' <summary>
    ''' Passes String.Empty as the only argument. The Boolean result comes straight from the
    ''' channel.
    ''' </summary>
    Public Shared Function IsInitialized() As Boolean
        For connectTry As Integer = 0 To 1
            Try
                Return _Channel.OnIsInitialized(String.Empty)
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Function
    Public Shared Function SharingList(ByVal Paths() As String) As RemovableSharingPathInfo()
        For connectTry As Integer = 0 To 1
            Try
                ' A new list is created on every attempt, so entries filled in by a failed first
                ' attempt are never mixed into the second attempt's results.
                Dim PathsFromPipeServer As New List(Of Tuple(Of String, String, String, String, Boolean))
                _Channel.OnShellSharingList(Paths, PathsFromPipeServer)

                ' Each 5-tuple becomes one RemovableSharingPathInfo in list order: Item1 Path,
                ' Item2 UserName, Item3 Space, Item4 SharePath, Item5 Removable. An empty list
                ' yields an empty array, not Nothing.
                Return PathsFromPipeServer.Select(Function(PathInfo) New RemovableSharingPathInfo(PathInfo.Item1, PathInfo.Item2, PathInfo.Item3, PathInfo.Item4, PathInfo.Item5)).ToArray
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Function
    Public Shared Function RecoverSharingList(ByVal Path As String) As SharingPathInfo()
        For connectTry As Integer = 0 To 1
            Try
                ' Fresh list per attempt, for the same reason as in SharingList.
                Dim PathFromPipeServer As New List(Of Tuple(Of String, String, String, String))
                _Channel.OnRecoverSharingFiles(Path, PathFromPipeServer)

                ' Each 4-tuple maps in order to Path, UserName, Space and SharePath. The array is
                ' returned in the order the channel filled the list, not sorted.
                Return PathFromPipeServer.Select(Function(PathInfo) New SharingPathInfo(PathInfo.Item1, PathInfo.Item2, PathInfo.Item3, PathInfo.Item4)).ToArray
            Catch ex As Exception
                _Channel = Channel.GetChannel()
                Continue For
            End Try
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Function
    Public Shared Sub AdjustVirtualDiskSize(ByVal Adjusted As Boolean)
        For connectTry As Integer = 0 To 1
            Try
                _Channel.OnAdjustVirtualDiskSize(Adjusted)
            Catch ex As Exception
                ' Only this method and RemoveSharing show the message before retrying. If both
                ' attempts fail, the user sees two message boxes before the final exception is
                ' thrown.
                MsgBox(ex.Message)
                _Channel = Channel.GetChannel()
                Continue For
            End Try

            Exit Sub
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Sub
    Public Shared Sub RemoveSharing(ByVal Path As String, ByVal UserName As String, ByVal Space As String)
        For connectTry As Integer = 0 To 1
            Try
                ' Also sends whether Path is an existing directory, evaluated on each attempt.
                _Channel.OnRemoveSharing(Path, My.Computer.FileSystem.DirectoryExists(Path), UserName, Space)
            Catch ex As Exception
                MsgBox(ex.Message)
                _Channel = Channel.GetChannel()
                Continue For
            End Try

            Exit Sub
        Next
        Throw New Exception(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected)
    End Sub

    ''' <summary>
    ''' One entry produced by SharingList. Its data is fixed at construction, and only Remove is
    ''' writable. Remove starts as False, so a caller can mark entries after the list is built.
    ''' </summary>
    Public Class RemovableSharingPathInfo
        Public ReadOnly Property Path As String
            Get
                Return _Path
            End Get
        End Property
        Public ReadOnly Property UserName As String
            Get
                Return _UserName
            End Get
        End Property
        Public ReadOnly Property Space As String
            Get
                Return _Space
            End Get
        End Property
        Public ReadOnly Property SharePath As String
            Get
                Return _SharePath
            End Get
        End Property
        Public ReadOnly Property Removable As Boolean
            Get
                Return _Removable
            End Get
        End Property
        ''' <summary>
        ''' Never set by the constructor and not read anywhere in this class. It holds whatever the
        ''' caller assigns.
        ''' </summary>
        Public Property Remove As Boolean
            Set(value As Boolean)
                _Remove = value
            End Set
            Get
                Return _Remove
            End Get
        End Property

        Private _Path As String
        Private _UserName As String
        Private _Space As String
        Private _SharePath As String
        Private _Removable As Boolean
        Private _Remove As Boolean

        Public Sub New(ByVal Path As String, ByVal UserName As String, ByVal Space As String, ByVal SharePath As String, ByVal Removable As Boolean)
            _Path = Path
            _UserName = UserName
            _Space = Space
            _SharePath = SharePath
            _Removable = Removable
        End Sub
    End Class
    ''' <summary>
    ''' One entry produced by RecoverSharingList. IComparable lets an array of these be sorted, for
    ''' example with Array.Sort, ordered by Path.
    ''' </summary>
    Public Class SharingPathInfo
        Implements IComparable
        Public ReadOnly Property Path As String
            Get
                Return _Path
            End Get
        End Property
        Public ReadOnly Property UserName As String
            Get
                Return _UserName
            End Get
        End Property
        Public ReadOnly Property Space As String
            Get
                Return _Space
            End Get
        End Property
        Public ReadOnly Property SharePath As String
            Get
                Return _SharePath
            End Get
        End Property

        Private _Path As String
        Private _UserName As String
        Private _Space As String
        Private _SharePath As String

        Public Sub New(ByVal Path As String, ByVal UserName As String, ByVal Space As String, ByVal SharePath As String)
            _Path = Path
            _UserName = UserName
            _Space = Space
            _SharePath = SharePath
        End Sub
        ''' <summary>
        ''' Delegates to String.CompareTo on Path, a culture-sensitive comparison. Any argument that
        ''' is not a SharingPathInfo, including Nothing, compares as equal and returns 0.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If TypeOf obj Is SharingPathInfo Then
                Return Me.Path.CompareTo(CType(obj, SharingPathInfo).Path)
            End If

            Return 0
        End Function
    End Class
End Class
