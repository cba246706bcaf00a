Imports System.Configuration
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Runtime.Serialization.Formatters

Namespace Quasavel.IPCCore

    ''' <summary>
    ''' The IPC object of the Quasavel Live service. The service hosts one instance over .NET
    ''' Remoting's IpcChannel (see Host); the shell extension and the user interface reach it through
    ''' GetChannel. Every OnXxx call raises the matching event in the hosting process, whose handler
    ''' reads the inputs from the event arguments and sets the result.
    ''' </summary>
    Public Class Channel
        Inherits MarshalByRefObject

#Region "Endpoint"

        ''' <summary>
        ''' The service's address, "ipc://PortName/ObjectUri". The environment variable
        ''' QUASAVEL_CHANNEL comes first, then the appSettings key QuasavelChannel, then the default
        ''' ipc://QuasavelLive/Channel.
        ''' </summary>
        Public Shared ReadOnly Property Endpoint As String
            Get
                Dim Value As String = System.Environment.GetEnvironmentVariable("QUASAVEL_CHANNEL")
                If String.IsNullOrEmpty(Value) Then Value = ConfigurationManager.AppSettings("QuasavelChannel")
                If String.IsNullOrEmpty(Value) Then Value = "ipc://QuasavelLive/Channel"
                Return Value
            End Get
        End Property

        Private Shared _IpcChannel As IpcChannel
        Private Shared ReadOnly _ChannelLock As New Object

        ''' <summary>
        ''' Registers the one IpcChannel of this process (Mono refuses a second). A PortName makes it
        ''' listen as well; Nothing gives a client-only channel.
        ''' </summary>
        Private Shared Sub RegisterChannel(ByVal PortName As String)
            SyncLock _ChannelLock
                If _IpcChannel IsNot Nothing Then Return
                Dim Properties As New Hashtable
                Properties("name") = "QuasavelLive"
                If PortName IsNot Nothing Then Properties("portName") = PortName
                _IpcChannel = New IpcChannel(Properties, New BinaryClientFormatterSinkProvider, New BinaryServerFormatterSinkProvider With {.TypeFilterLevel = TypeFilterLevel.Full})
                ChannelServices.RegisterChannel(_IpcChannel, False)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Serves a new Channel at the endpoint and returns it, so the caller can handle its events.
        ''' </summary>
        Public Shared Function Host() As Channel
            ' Split by hand: Uri lower-cases the host, and the port name is case-sensitive here.
            Dim Address As String() = Endpoint.Substring(Endpoint.IndexOf("://") + 3).Split({"/"c}, 2)
            RegisterChannel(Address(0))
            Dim Service As New Channel
            RemotingServices.Marshal(Service, Address(1), GetType(Channel))
            Return Service
        End Function

        ''' <summary>
        ''' Connects to the service; Nothing when no service answers.
        ''' </summary>
        Public Shared Function GetChannel() As Channel
            RegisterChannel(Nothing)
            Dim Proxy As Channel = CType(Activator.GetObject(GetType(Channel), Endpoint), Channel)
            Try
                ' A cheap remote call: it fails when nothing listens at the endpoint.
                Proxy.IsAlive()
            Catch
                Return Nothing
            End Try
            Return Proxy
        End Function

        ''' <summary>
        ''' The service's own channel; the same service as GetChannel.
        ''' </summary>
        Public Shared Function GetServiceChannel() As Channel
            Return GetChannel()
        End Function

        Public Function IsAlive() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' The served instance lives as long as its host.
        ''' </summary>
        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function

#End Region

#Region "Event arguments"

        ''' <summary>
        ''' The inputs of one call, in the order of its parameters, and the result the handler sets.
        ''' A handler may also replace an input that the caller passes ByRef.
        ''' </summary>
        Public Class ChannelEventArgs
            Inherits EventArgs
            Public ReadOnly Property Arguments As Object()
            Public Property Result As Object
            Public Sub New(ByVal ParamArray Arguments As Object())
                Me.Arguments = Arguments
            End Sub
        End Class

        Public Class SetNewSharingEventArgs
            Inherits ChannelEventArgs
            Public Enum ResultType
                Success
                FolderNameReapet
                FolderNameNotAllow
                IsPhysicalFolder
                NotFoundFolder
                NotFoundSpace
                UnknownError
            End Enum
            Public Sub New(ByVal ParamArray Arguments As Object())
                MyBase.New(Arguments)
                Result = ResultType.UnknownError
            End Sub
        End Class

        ''' <summary>
        ''' Shares SetNewSharingEventArgs.ResultType.
        ''' </summary>
        Public Class CreateNewFolderEventArgs
            Inherits SetNewSharingEventArgs
            Public Sub New(ByVal ParamArray Arguments As Object())
                MyBase.New(Arguments)
            End Sub
        End Class

        ''' <summary>
        ''' Runs the handlers of one call in the hosting process; a call with no handler fails.
        ''' </summary>
        Private Function Raise(Of T As ChannelEventArgs)(ByVal Handler As EventHandler(Of T), ByVal Name As String, ByVal e As T) As T
            If Handler Is Nothing Then Throw New NotSupportedException(String.Format("The service does not answer {0}.", Name))
            Handler(Me, e)
            Return e
        End Function

#End Region

#Region "Shell extension"

        Public Event EnableVirtualDiskDevelopMode As EventHandler(Of ChannelEventArgs)
        Public Event DisableVirtualDiskDevelopMode As EventHandler(Of ChannelEventArgs)
        Public Event RenameFolder As EventHandler(Of CreateNewFolderEventArgs)
        Public Event CreateNewFolder As EventHandler(Of CreateNewFolderEventArgs)
        Public Event SetNewSharing As EventHandler(Of SetNewSharingEventArgs)
        Public Event GetCanAddSharingFolders As EventHandler(Of ChannelEventArgs)
        Public Event ShellCheckPathSharing As EventHandler(Of ChannelEventArgs)
        Public Event ShellCheckPathSharingStatus As EventHandler(Of ChannelEventArgs)
        Public Event ShellNewSharing As EventHandler(Of ChannelEventArgs)
        Public Event IsInitialized As EventHandler(Of ChannelEventArgs)
        Public Event ShellSharingList As EventHandler(Of ChannelEventArgs)
        Public Event RecoverSharingFiles As EventHandler(Of ChannelEventArgs)
        Public Event AdjustVirtualDiskSize As EventHandler(Of ChannelEventArgs)
        Public Event RemoveSharing As EventHandler(Of ChannelEventArgs)

        Public Sub OnEnableVirtualDiskDevelopMode(ByVal ProcessId As Integer)
            Raise(EnableVirtualDiskDevelopModeEvent, "OnEnableVirtualDiskDevelopMode", New ChannelEventArgs(ProcessId))
        End Sub
        Public Sub OnDisableVirtualDiskDevelopMode(ByVal ProcessId As Integer)
            Raise(DisableVirtualDiskDevelopModeEvent, "OnDisableVirtualDiskDevelopMode", New ChannelEventArgs(ProcessId))
        End Sub
        Public Function OnRenameFolder(ByVal UserName As String, ByVal SpaceName As String, ByVal FolderId As Guid, ByVal FolderName As String) As SetNewSharingEventArgs.ResultType
            Return Raise(RenameFolderEvent, "OnRenameFolder", New CreateNewFolderEventArgs(UserName, SpaceName, FolderId, FolderName)).Result
        End Function
        ''' <summary>
        ''' NewFolderId comes back as the id the service gave the new folder.
        ''' </summary>
        Public Function OnCreateNewFolder(ByVal UserName As String, ByVal SpaceName As String, ByVal FolderId As Guid, ByVal FolderName As String, ByRef NewFolderId As Guid) As SetNewSharingEventArgs.ResultType
            Dim e As CreateNewFolderEventArgs = Raise(CreateNewFolderEvent, "OnCreateNewFolder", New CreateNewFolderEventArgs(UserName, SpaceName, FolderId, FolderName, NewFolderId))
            NewFolderId = e.Arguments(4)
            Return e.Result
        End Function
        ''' <summary>
        ''' Each of Folders is {FolderId, UserName, SpaceName}.
        ''' </summary>
        Public Function OnSetNewSharing(ByVal Paths As String(), ByVal Folders As Object()()) As SetNewSharingEventArgs.ResultType
            Return Raise(SetNewSharingEvent, "OnSetNewSharing", New SetNewSharingEventArgs(Paths, Folders)).Result
        End Function
        ''' <summary>
        ''' One entry per space: {RootFolderId, UserName, Folders, Grey, SpaceName}, each of Folders
        ''' being {FolderId, Name, Folders, Grey}.
        ''' </summary>
        Public Function OnGetCanAddSharingFolders(ByVal Paths As String()) As Object()()
            Return Raise(GetCanAddSharingFoldersEvent, "OnGetCanAddSharingFolders", New ChannelEventArgs(New Object() {Paths})).Result
        End Function
        Public Function OnShellCheckPathSharing(ByVal Path As String, ByVal IsDirectory As Boolean) As Boolean
            Return Raise(ShellCheckPathSharingEvent, "OnShellCheckPathSharing", New ChannelEventArgs(Path, IsDirectory)).Result
        End Function
        Public Function OnShellCheckPathSharingStatus(ByVal Path As String, ByVal IsDirectory As Boolean) As Boolean
            Return Raise(ShellCheckPathSharingStatusEvent, "OnShellCheckPathSharingStatus", New ChannelEventArgs(Path, IsDirectory)).Result
        End Function
        Public Function OnShellNewSharing(ByVal Paths As String()) As String
            Return Raise(ShellNewSharingEvent, "OnShellNewSharing", New ChannelEventArgs(New Object() {Paths})).Result
        End Function
        Public Function OnIsInitialized(ByVal Account As String) As Boolean
            Return Raise(IsInitializedEvent, "OnIsInitialized", New ChannelEventArgs(Account)).Result
        End Function
        ''' <summary>
        ''' List comes back holding (Path, UserName, Space, SharePath, Removable) of every sharing at
        ''' or under Paths.
        ''' </summary>
        Public Sub OnShellSharingList(ByVal Paths As String(), ByRef List As List(Of Tuple(Of String, String, String, String, Boolean)))
            Dim e As ChannelEventArgs = Raise(ShellSharingListEvent, "OnShellSharingList", New ChannelEventArgs(Paths, List))
            List = e.Arguments(1)
        End Sub
        ''' <summary>
        ''' List comes back holding (Path, UserName, Space, SharePath) of every sharing at or under
        ''' Path.
        ''' </summary>
        Public Sub OnRecoverSharingFiles(ByVal Path As String, ByRef List As List(Of Tuple(Of String, String, String, String)))
            Dim e As ChannelEventArgs = Raise(RecoverSharingFilesEvent, "OnRecoverSharingFiles", New ChannelEventArgs(Path, List))
            List = e.Arguments(1)
        End Sub
        Public Sub OnAdjustVirtualDiskSize(ByVal Adjusted As Boolean)
            Raise(AdjustVirtualDiskSizeEvent, "OnAdjustVirtualDiskSize", New ChannelEventArgs(Adjusted))
        End Sub
        Public Sub OnRemoveSharing(ByVal Path As String, ByVal IsDirectory As Boolean, ByVal UserName As String, ByVal Space As String)
            Raise(RemoveSharingEvent, "OnRemoveSharing", New ChannelEventArgs(Path, IsDirectory, UserName, Space))
        End Sub

#End Region

#Region "User interface"

        Public Event UILogin As EventHandler(Of ChannelEventArgs)
        Public Event VirtualDiskLogin As EventHandler(Of ChannelEventArgs)
        Public Event GetVirtualDiskAccount As EventHandler(Of ChannelEventArgs)
        Public Event GetVirtualDiskDriveLetter As EventHandler(Of ChannelEventArgs)
        Public Event GetComputers As EventHandler(Of ChannelEventArgs)
        Public Event GetMachineComputers As EventHandler(Of ChannelEventArgs)
        Public Event MoveMachine As EventHandler(Of ChannelEventArgs)
        Public Event MoveComputer As EventHandler(Of ChannelEventArgs)
        Public Event GetAppList As EventHandler(Of ChannelEventArgs)
        Public Event GetAllAppList As EventHandler(Of ChannelEventArgs)
        Public Event GetAppListCategories As EventHandler(Of ChannelEventArgs)
        Public Event UpdateAppListCategories As EventHandler(Of ChannelEventArgs)
        Public Event UpdateAppCategories As EventHandler(Of ChannelEventArgs)
        Public Event GetAppListType As EventHandler(Of ChannelEventArgs)
        Public Event SetAppListType As EventHandler(Of ChannelEventArgs)
        Public Event GetOpenWithAppList As EventHandler(Of ChannelEventArgs)
        Public Event GetAppOpenActionsWithExtensions As EventHandler(Of ChannelEventArgs)
        Public Event GetAppFlowDatas As EventHandler(Of ChannelEventArgs)
        Public Event GetComponentsUpdateStatus As EventHandler(Of ChannelEventArgs)
        Public Event CancelUpdate As EventHandler(Of ChannelEventArgs)
        Public Event GetVirtualDiskDownloads As EventHandler(Of ChannelEventArgs)

        ''' <summary>
        ''' Data is the sign-in data the web page sent, already decrypted. True when the service
        ''' accepts it.
        ''' </summary>
        Public Function OnUILogin(ByVal ProcessId As Integer, ByVal Data As Byte()) As Boolean
            Return Raise(UILoginEvent, "OnUILogin", New ChannelEventArgs(ProcessId, Data)).Result
        End Function
        ''' <summary>
        ''' Signs the virtual disk in; UnauthorizedAccessException while no sign-in data is known.
        ''' </summary>
        Public Sub OnVirtualDiskLogin(ByVal ProcessId As Integer, ByVal StartWithWindows As Boolean, ByVal ListType As AppListType)
            Raise(VirtualDiskLoginEvent, "OnVirtualDiskLogin", New ChannelEventArgs(ProcessId, StartWithWindows, ListType))
        End Sub
        ''' <summary>
        ''' The signed-in account, empty when none.
        ''' </summary>
        Public Function OnGetVirtualDiskAccount(ByVal ProcessId As Integer) As String
            Return Raise(GetVirtualDiskAccountEvent, "OnGetVirtualDiskAccount", New ChannelEventArgs(ProcessId)).Result
        End Function
        Public Function OnGetVirtualDiskDriveLetter() As Char
            Return Raise(GetVirtualDiskDriveLetterEvent, "OnGetVirtualDiskDriveLetter", New ChannelEventArgs()).Result
        End Function
        ''' <summary>
        ''' The account's spaces; UnauthorizedAccessException while no sign-in data is known.
        ''' </summary>
        Public Function OnGetComputers(ByVal ProcessId As Integer) As String()
            Return Raise(GetComputersEvent, "OnGetComputers", New ChannelEventArgs(ProcessId)).Result
        End Function
        ''' <summary>
        ''' How many computers this machine holds.
        ''' </summary>
        Public Function OnGetMachineComputers(ByVal ProcessId As Integer, ByVal Space As String) As Integer
            Return Raise(GetMachineComputersEvent, "OnGetMachineComputers", New ChannelEventArgs(ProcessId, Space)).Result
        End Function
        Public Sub OnMoveMachine(ByVal ProcessId As Integer, ByVal Space As String)
            Raise(MoveMachineEvent, "OnMoveMachine", New ChannelEventArgs(ProcessId, Space))
        End Sub
        Public Sub OnMoveComputer(ByVal ProcessId As Integer, ByVal Space As String)
            Raise(MoveComputerEvent, "OnMoveComputer", New ChannelEventArgs(ProcessId, Space))
        End Sub
        ''' <summary>
        ''' The account's own categories with their apps, names in the language LCID.
        ''' </summary>
        Public Function OnGetAppList(ByVal ProcessId As Integer, ByVal LCID As Integer) As AppListCategory()
            Return Raise(GetAppListEvent, "OnGetAppList", New ChannelEventArgs(ProcessId, LCID)).Result
        End Function
        ''' <summary>
        ''' The catalogue's categories with their apps, names in the language LCID.
        ''' </summary>
        Public Function OnGetAllAppList(ByVal ProcessId As Integer, ByVal LCID As Integer) As AppSystemCategory()
            Return Raise(GetAllAppListEvent, "OnGetAllAppList", New ChannelEventArgs(ProcessId, LCID)).Result
        End Function
        Public Function OnGetAppListCategories(ByVal ProcessId As Integer) As AppListCategory()
            Return Raise(GetAppListCategoriesEvent, "OnGetAppListCategories", New ChannelEventArgs(ProcessId)).Result
        End Function
        ''' <summary>
        ''' Replaces the account's category list.
        ''' </summary>
        Public Sub OnUpdateAppListCategories(ByVal ProcessId As Integer, ByVal Categories As AppListCategory())
            Raise(UpdateAppListCategoriesEvent, "OnUpdateAppListCategories", New ChannelEventArgs(ProcessId, Categories))
        End Sub
        ''' <summary>
        ''' Sets the categories the app (by English name) belongs to.
        ''' </summary>
        Public Sub OnUpdateAppCategories(ByVal ProcessId As Integer, ByVal EnglishName As String, ByVal CategoryIds As Guid())
            Raise(UpdateAppCategoriesEvent, "OnUpdateAppCategories", New ChannelEventArgs(ProcessId, EnglishName, CategoryIds))
        End Sub
        ''' <summary>
        ''' Where the app list's shortcuts run from, as the virtual disk signed in with it.
        ''' </summary>
        Public Function OnGetAppListType(ByVal ProcessId As Integer) As AppListType
            Return Raise(GetAppListTypeEvent, "OnGetAppListType", New ChannelEventArgs(ProcessId)).Result
        End Function
        Public Sub OnSetAppListType(ByVal ProcessId As Integer, ByVal ListType As AppListType)
            Raise(SetAppListTypeEvent, "OnSetAppListType", New ChannelEventArgs(ProcessId, ListType))
        End Sub
        ''' <summary>
        ''' (0) the apps that name Extension, (1) the apps that open any file. A ProcessId of -1 asks
        ''' for the whole catalogue, another one for the account's apps only.
        ''' </summary>
        Public Function OnGetOpenWithAppList(ByVal ProcessId As Integer, ByVal Extension As String, ByVal LCID As Integer) As OpenWithApp()()
            Return Raise(GetOpenWithAppListEvent, "OnGetOpenWithAppList", New ChannelEventArgs(ProcessId, Extension, LCID)).Result
        End Function
        ''' <summary>
        ''' Nothing for an unknown app.
        ''' </summary>
        Public Function OnGetAppOpenActionsWithExtensions(ByVal ProcessId As Integer, ByVal AppName As String, ByVal LCID As Integer) As AppOpenActionsWithExtensions
            Return Raise(GetAppOpenActionsWithExtensionsEvent, "OnGetAppOpenActionsWithExtensions", New ChannelEventArgs(ProcessId, AppName, LCID)).Result
        End Function
        Public Function OnGetAppFlowDatas() As AppFlowData()
            Return Raise(GetAppFlowDatasEvent, "OnGetAppFlowDatas", New ChannelEventArgs()).Result
        End Function
        ''' <summary>
        ''' How far the service's component update is.
        ''' </summary>
        Public Function OnGetComponentsUpdateStatus() As ComponentsUpdateStatus
            Return Raise(GetComponentsUpdateStatusEvent, "OnGetComponentsUpdateStatus", New ChannelEventArgs()).Result
        End Function
        ''' <summary>
        ''' Stops the component update, so the user interface can start offline.
        ''' </summary>
        Public Sub OnCancelUpdate()
            Raise(CancelUpdateEvent, "OnCancelUpdate", New ChannelEventArgs())
        End Sub
        ''' <summary>
        ''' The virtual disk's cache downloads, finished ones with Position = Length.
        ''' </summary>
        Public Function OnGetVirtualDiskDownloads() As VirtualDiskDownload()
            Return Raise(GetVirtualDiskDownloadsEvent, "OnGetVirtualDiskDownloads", New ChannelEventArgs()).Result
        End Function

#End Region

#Region "Data types"

        Public Enum AppListType
            ServerList
            LocalList
        End Enum

        ''' <summary>
        ''' One app of the catalogue. Paths are relative to the app's folder "X:\$Apps\EnglishName"
        ''' and begin with "\".
        ''' </summary>
        <Serializable>
        Public Class AppList
            Public Property Name As String
            Public Property EnglishName As String
            Public Property DefaultExecutePath As String
            Public Property Shortcuts As Shortcut() = {}
            Public Property Introduction As String
            ''' <summary>
            ''' Addresses of screen shots; Nothing when there are none.
            ''' </summary>
            Public Property ScreenShotList As String()
            ''' <summary>
            ''' An image file's bytes.
            ''' </summary>
            Public Property Icon As Byte()
            ''' <summary>
            ''' The account's categories that hold this app.
            ''' </summary>
            Public Property Categories As AppListCategory() = {}

            <Serializable>
            Public Class Shortcut
                Public Property Name As String
                Public Property Path As String
            End Class
        End Class

        ''' <summary>
        ''' A category of the account's own list. Categories equal by ID.
        ''' </summary>
        <Serializable>
        Public Class AppListCategory
            Public Property ID As Guid
            Public Property Caption As String
            Public Property BackgroundImageFileName As String
            Public Property IsActive As Boolean = True
            Public Property ListOpen As Boolean = True
            ''' <summary>
            ''' The apps with the UTC time each was added.
            ''' </summary>
            Public Property Apps As Tuple(Of AppList, Date)() = {}

            Public Sub New()
            End Sub
            Public Sub New(ByVal ID As Guid, ByVal Caption As String, ByVal BackgroundImageFileName As String)
                Me.ID = ID
                Me.Caption = Caption
                Me.BackgroundImageFileName = BackgroundImageFileName
            End Sub
            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Return TypeOf obj Is AppListCategory AndAlso CType(obj, AppListCategory).ID = ID
            End Function
            Public Overrides Function GetHashCode() As Integer
                Return ID.GetHashCode
            End Function
        End Class

        ''' <summary>
        ''' A category of the catalogue.
        ''' </summary>
        <Serializable>
        Public Class AppSystemCategory
            Public Property ID As Guid
            Public Property Caption As String
            Public Property Apps As AppList() = {}
        End Class

        ''' <summary>
        ''' One way an app opens files. ExecutablePath and DefaultIcon.IconPath are relative to the
        ''' app's folder and begin with "\".
        ''' </summary>
        <Serializable>
        Public Class OpenWithApp
            Public Property AppName As String
            Public Property Description As String
            Public Property CompanyName As String
            Public Property FileDescription As String
            Public Property ExecutablePath As String
            ''' <summary>
            ''' The arguments, as "%1".
            ''' </summary>
            Public Property Command As String
            Public Property Icon As Byte()
            Public Property DDEExec As DDEExecData
            Public Property DefaultIcon As IconData

            <Serializable>
            Public Class DDEExecData
                Public Property Command As String
                Public Property Application As String
                Public Property Topic As String
                Public Property Ifexec As String
            End Class
            <Serializable>
            Public Class IconData
                Public Property IconPath As String
                Public Property Index As Integer
            End Class
        End Class

        ''' <summary>
        ''' Extensions are lower case without a dot; "*" stands for any file.
        ''' </summary>
        <Serializable>
        Public Class OpenWithAppWithExtensions
            Inherits OpenWithApp
            Public Property Extensions As String() = {}
        End Class

        <Serializable>
        Public Class AppOpenActionsWithExtensions
            Public Property AppName As String
            Public Property OpenWithAppWithExtensions As OpenWithAppWithExtensions() = {}
        End Class

        ''' <summary>
        ''' Network traffic of one executable; an empty AppName is the system's.
        ''' </summary>
        <Serializable>
        Public Class AppFlowData
            Public Property AppName As String
            Public Property ProcessPath As String
            Public Property LastSecondUploadBytes As Long
            Public Property LastSecondDownloadBytes As Long
            Public Property UploadBytes As Long
            Public Property DownloadBytes As Long
        End Class

        <Serializable>
        Public Class ComponentsUpdateStatus
            Public Property DownloadSize As Long
            Public Property AllComponentCount As Integer
            Public Property InstallingComponentName As String
            Public Property DownloadedSize As Long
            Public Property InstalledComponentCount As Integer
            ''' <summary>
            ''' True once the update finished or was cancelled.
            ''' </summary>
            Public Property Completed As Boolean
        End Class

        ''' <summary>
        ''' A file the virtual disk caches; Length is 0 while it is not known.
        ''' </summary>
        <Serializable>
        Public Class VirtualDiskDownload
            Public Property Index As String
            Public Property AppName As String
            Public Property Position As Long
            Public Property Length As Long
            Public Property Speed As Long
        End Class

#End Region

    End Class

End Namespace
