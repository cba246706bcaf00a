' Stands in for the Quasavel Live service (process QuasavelLive) behind Quasavel.IPCCore.Channel.
' In the product that service runs the virtual disk driver and talks to the online account, sharing
' and app catalogue servers; none of that exists here. This console program hosts the project's own
' Channel at its endpoint and answers every call from in-memory state seeded from ServiceData.xml,
' printing one line per call. At start it installs the components named there by copying their
' files from Data/ (reported through OnGetComponentsUpdateStatus); after the virtual disk signs in
' it copies the apps' files into the disk folder (reported through OnGetVirtualDiskDownloads).
'
'     mono QuasavelService.exe [RootFolder] [BytesPerSecond]
'
' RootFolder (default <temp>/QuasavelLive) holds Disk/ (the folder standing for the virtual disk)
' and Components/; BytesPerSecond (default 4096) paces the copies so progress can be watched.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Xml.Linq
Imports Quasavel.IPCCore
Imports ResultType = Quasavel.IPCCore.Channel.SetNewSharingEventArgs.ResultType

Public Module Program
    Public Sub Main(ByVal Args As String())
        Dim Root As String = If(Args.Length > 0, Args(0), Path.Combine(Path.GetTempPath, "QuasavelLiveService"))
        Dim Rate As Integer = If(Args.Length > 1, CInt(Args(1)), 4096)
        Dim Service As New ServiceState(AppDomain.CurrentDomain.BaseDirectory, Root, Rate)
        Service.CountComponents()
        Service.Attach(Channel.Host())
        Console.WriteLine("Quasavel Live stand-in serving {0}; disk folder {1}", Channel.Endpoint, Service.DiskFolder)
        Call New Thread(AddressOf Service.InstallComponents) With {.IsBackground = True}.Start()
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module

''' <summary>
''' The service's state and its answers to the Channel's calls.
''' </summary>
Public Class ServiceState

    Private Class Folder
        Public Id As Guid
        Public Name As String
        Public Physical As Boolean
        Public Parent As Folder
        Public ReadOnly Children As New List(Of Folder)
    End Class

    Private Class Sharing
        Public Path As String
        Public IsDirectory As Boolean
        Public Folder As Folder
    End Class

    Private Class UserCategory
        Public ID As Guid
        Public Caption As String
        Public Background As String
        Public IsActive As Boolean = True
        Public ListOpen As Boolean = True
        Public ReadOnly Apps As New List(Of Tuple(Of String, Date))
    End Class

    Private Class Traffic
        Public AppName As String
        Public ProcessPath As String
        Public UploadRate As Long
        Public DownloadRate As Long
        Public Upload As Long
        Public Download As Long
    End Class

    Private ReadOnly _Lock As New Object
    Private ReadOnly _DataFolder As String
    Private ReadOnly _Rate As Integer
    Private ReadOnly _Seed As XElement
    Private ReadOnly _Catalogue As XElement
    Private ReadOnly _AccountName As String
    Private ReadOnly _Password As String
    Private ReadOnly _DriveLetter As Char
    Private ReadOnly _Machine As String
    Private ReadOnly _Root As String
    Private ReadOnly _ComponentsFolder As String
    ''' <summary>
    ''' One root folder per space; the root's name is the space's name.
    ''' </summary>
    Private ReadOnly _Spaces As New List(Of Folder)
    Private ReadOnly _Sharings As New List(Of Sharing)
    Private _Categories As New List(Of UserCategory)
    Private ReadOnly _Computers As New Dictionary(Of String, String)
    Private ReadOnly _Traffic As New List(Of Traffic)
    Private _TrafficTime As Date = Date.UtcNow
    Private ReadOnly _NewSharingKeys As New Dictionary(Of String, String())
    Private _SignedIn As Boolean
    Private _DiskAccount As String = String.Empty
    Private _Initialized As Boolean
    Private _ListType As Channel.AppListType
    Private _StartWithWindows As Boolean
    Private _DiskAdjusted As Boolean
    Private _Downloading As Boolean
    Private _CancelUpdate As Boolean
    Private ReadOnly _Status As New Channel.ComponentsUpdateStatus
    Private ReadOnly _Downloads As New List(Of Channel.VirtualDiskDownload)

    Public ReadOnly Property DiskFolder As String

    Public Sub New(ByVal Folder As String, ByVal Root As String, ByVal Rate As Integer)
        _DataFolder = Path.Combine(Folder, "Data")
        _Rate = Rate
        _Root = Root
        DiskFolder = Path.Combine(Root, "Disk")
        _ComponentsFolder = Path.Combine(Root, "Components")
        Directory.CreateDirectory(DiskFolder)
        _Seed = XElement.Load(Path.Combine(Folder, "ServiceData.xml"))
        _Catalogue = _Seed.Element("Catalogue")
        _DriveLetter = CChar(_Seed.@DriveLetter)
        _Machine = _Seed.@Machine
        Dim Account As XElement = _Seed.Element("Account")
        _AccountName = Account.@Name
        _Password = Account.@Password
        For Each SpaceElement As XElement In Account.Elements("Space")
            _Spaces.Add(ReadFolder(SpaceElement, Nothing))
        Next
        For Each CategoryElement As XElement In Account.Element("Categories").Elements("Category")
            Dim Category As New UserCategory With {.ID = New Guid(CategoryElement.@Id), .Caption = CategoryElement.@Caption, .Background = CategoryElement.@Background}
            For Each AppElement As XElement In CategoryElement.Elements("App")
                Category.Apps.Add(Tuple.Create(AppElement.@EnglishName, CDate(AppElement.@Added).ToUniversalTime))
            Next
            _Categories.Add(Category)
        Next
        For Each Computer As XElement In _Seed.Element("Computers").Elements("Computer")
            _Computers.Add(Computer.@Name, Computer.@Space)
        Next
        For Each TrafficElement As XElement In _Catalogue.Descendants("Traffic")
            Dim App As XElement = TrafficElement.Parent
            Dim IsApp As Boolean = App.Name = "App"
            _Traffic.Add(New Traffic With {
                .AppName = If(IsApp, App.@EnglishName, String.Empty),
                .ProcessPath = If(IsApp, String.Format("{0}:\$Apps\{1}{2}", _DriveLetter, App.@EnglishName, TrafficElement.@Path), TrafficElement.@Path),
                .UploadRate = CLng(TrafficElement.@Upload), .DownloadRate = CLng(TrafficElement.@Download)})
        Next
    End Sub

    Private Function ReadFolder(ByVal Element As XElement, ByVal Parent As Folder) As Folder
        Dim Folder As New Folder With {.Id = New Guid(Element.@Id), .Name = Element.@Name, .Physical = Element.@Physical = "true", .Parent = Parent}
        For Each Child As XElement In Element.Elements("Folder")
            Folder.Children.Add(ReadFolder(Child, Folder))
        Next
        For Each SharingElement As XElement In Element.Elements("Sharing")
            Dim SharedPath As String = Path.Combine(_Root, SharingElement.@Path)
            _Sharings.Add(New Sharing With {.Path = SharedPath, .IsDirectory = Not Path.HasExtension(SharedPath), .Folder = Folder})
        Next
        Return Folder
    End Function

#Region "Answering"

    ''' <summary>
    ''' Hooks every call of the hosted Channel.
    ''' </summary>
    Public Sub Attach(ByVal Service As Channel)
        AddHandler Service.EnableVirtualDiskDevelopMode, Sub(s, e) Serve("OnEnableVirtualDiskDevelopMode", e, AddressOf EnableDevelopMode)
        AddHandler Service.DisableVirtualDiskDevelopMode, Sub(s, e) Serve("OnDisableVirtualDiskDevelopMode", e, AddressOf DisableDevelopMode)
        AddHandler Service.RenameFolder, Sub(s, e) Serve("OnRenameFolder", e, AddressOf RenameFolder)
        AddHandler Service.CreateNewFolder, Sub(s, e) Serve("OnCreateNewFolder", e, AddressOf CreateNewFolder)
        AddHandler Service.SetNewSharing, Sub(s, e) Serve("OnSetNewSharing", e, AddressOf SetNewSharing)
        AddHandler Service.GetCanAddSharingFolders, Sub(s, e) Serve("OnGetCanAddSharingFolders", e, AddressOf GetCanAddSharingFolders)
        AddHandler Service.ShellCheckPathSharing, Sub(s, e) Serve("OnShellCheckPathSharing", e, Sub(a) a.Result = _Sharings.Any(Function(Item) SamePath(Item.Path, a.Arguments(0)) AndAlso Item.IsDirectory = a.Arguments(1)))
        AddHandler Service.ShellCheckPathSharingStatus, Sub(s, e) Serve("OnShellCheckPathSharingStatus", e, Sub(a) a.Result = _Sharings.Any(Function(Item) SamePath(Item.Path, a.Arguments(0)) OrElse IsUnder(a.Arguments(0), Item.Path)))
        AddHandler Service.ShellNewSharing, Sub(s, e) Serve("OnShellNewSharing", e, AddressOf ShellNewSharing)
        AddHandler Service.IsInitialized, Sub(s, e) Serve("OnIsInitialized", e, Sub(a) a.Result = _Initialized AndAlso (String.IsNullOrEmpty(a.Arguments(0)) OrElse String.Equals(a.Arguments(0), _DiskAccount, StringComparison.OrdinalIgnoreCase)))
        AddHandler Service.ShellSharingList, Sub(s, e) Serve("OnShellSharingList", e, AddressOf ShellSharingList)
        AddHandler Service.RecoverSharingFiles, Sub(s, e) Serve("OnRecoverSharingFiles", e, AddressOf RecoverSharingFiles)
        AddHandler Service.AdjustVirtualDiskSize, Sub(s, e) Serve("OnAdjustVirtualDiskSize", e, Sub(a) _DiskAdjusted = a.Arguments(0))
        AddHandler Service.RemoveSharing, Sub(s, e) Serve("OnRemoveSharing", e, AddressOf RemoveSharing)
        AddHandler Service.UILogin, Sub(s, e) Serve("OnUILogin", e, AddressOf UILogin)
        AddHandler Service.VirtualDiskLogin, Sub(s, e) Serve("OnVirtualDiskLogin", e, AddressOf VirtualDiskLogin)
        AddHandler Service.GetVirtualDiskAccount, Sub(s, e) Serve("OnGetVirtualDiskAccount", e, Sub(a) a.Result = _DiskAccount)
        AddHandler Service.GetVirtualDiskDriveLetter, Sub(s, e) Serve("OnGetVirtualDiskDriveLetter", e, Sub(a) a.Result = _DriveLetter)
        AddHandler Service.GetComputers, Sub(s, e) Serve("OnGetComputers", e, AddressOf GetComputers)
        AddHandler Service.GetMachineComputers, Sub(s, e) Serve("OnGetMachineComputers", e, AddressOf GetMachineComputers)
        AddHandler Service.MoveMachine, Sub(s, e) Serve("OnMoveMachine", e, Sub(a) Move(a, True))
        AddHandler Service.MoveComputer, Sub(s, e) Serve("OnMoveComputer", e, Sub(a) Move(a, False))
        AddHandler Service.GetAppList, Sub(s, e) Serve("OnGetAppList", e, AddressOf GetAppList)
        AddHandler Service.GetAllAppList, Sub(s, e) Serve("OnGetAllAppList", e, AddressOf GetAllAppList)
        AddHandler Service.GetAppListCategories, Sub(s, e) Serve("OnGetAppListCategories", e, Sub(a) a.Result = BuildCatalogue(0).Item2)
        AddHandler Service.UpdateAppListCategories, Sub(s, e) Serve("OnUpdateAppListCategories", e, AddressOf UpdateAppListCategories)
        AddHandler Service.UpdateAppCategories, Sub(s, e) Serve("OnUpdateAppCategories", e, AddressOf UpdateAppCategories)
        AddHandler Service.GetAppListType, Sub(s, e) Serve("OnGetAppListType", e, Sub(a) a.Result = _ListType)
        AddHandler Service.SetAppListType, Sub(s, e) Serve("OnSetAppListType", e, Sub(a)
                                                                                 RequireDiskLogin()
                                                                                 _ListType = a.Arguments(1)
                                                                                 a.Result = _ListType
                                                                             End Sub)
        AddHandler Service.GetOpenWithAppList, Sub(s, e) Serve("OnGetOpenWithAppList", e, AddressOf GetOpenWithAppList)
        AddHandler Service.GetAppOpenActionsWithExtensions, Sub(s, e) Serve("OnGetAppOpenActionsWithExtensions", e, AddressOf GetAppOpenActionsWithExtensions)
        AddHandler Service.GetAppFlowDatas, Sub(s, e) Serve("OnGetAppFlowDatas", e, AddressOf GetAppFlowDatas)
        AddHandler Service.GetComponentsUpdateStatus, Sub(s, e) Serve("OnGetComponentsUpdateStatus", e, Sub(a) a.Result = New Channel.ComponentsUpdateStatus With {
            .DownloadSize = _Status.DownloadSize, .AllComponentCount = _Status.AllComponentCount, .InstallingComponentName = _Status.InstallingComponentName,
            .DownloadedSize = _Status.DownloadedSize, .InstalledComponentCount = _Status.InstalledComponentCount, .Completed = _Status.Completed})
        AddHandler Service.CancelUpdate, Sub(s, e) Serve("OnCancelUpdate", e, Sub(a) _CancelUpdate = True)
        AddHandler Service.GetVirtualDiskDownloads, Sub(s, e) Serve("OnGetVirtualDiskDownloads", e, Sub(a) a.Result = _Downloads.Select(Function(Item) New Channel.VirtualDiskDownload With {
            .Index = Item.Index, .AppName = Item.AppName, .Position = Item.Position, .Length = Item.Length, .Speed = Item.Speed}).ToArray)
    End Sub

    ''' <summary>
    ''' Answers one call under the state's lock and prints it with its result or exception.
    ''' </summary>
    Private Sub Serve(Of T As Channel.ChannelEventArgs)(ByVal Name As String, ByVal e As T, ByVal Handler As Action(Of T))
        SyncLock _Lock
            Try
                Handler(e)
                Log("{0}({1}) = {2}", Name, String.Join(", ", e.Arguments.Select(AddressOf Describe)), Describe(e.Result))
            Catch ex As Exception
                Log("{0}({1}) threw {2}: {3}", Name, String.Join(", ", e.Arguments.Select(AddressOf Describe)), ex.GetType.Name, ex.Message)
                Throw
            End Try
        End SyncLock
    End Sub

    Private Shared Sub Log(ByVal Format As String, ByVal ParamArray Args As Object())
        Console.WriteLine("{0:HH:mm:ss} {1}", Date.Now, String.Format(Format, Args))
    End Sub

    Private Shared Function Describe(ByVal Value As Object) As String
        If Value Is Nothing Then Return "Nothing"
        If TypeOf Value Is String Then Return String.Format("""{0}""", Value)
        If TypeOf Value Is Byte() Then Return String.Format("[{0} bytes]", CType(Value, Byte()).Length)
        If TypeOf Value Is IEnumerable Then Return String.Format("[{0}]", String.Join(", ", CType(Value, IEnumerable).Cast(Of Object).Select(AddressOf Describe)))
        ' The Channel's data types print as their name and what names them.
        Dim Key As Reflection.PropertyInfo = {"EnglishName", "Caption", "AppName", "InstallingComponentName"}.Select(Function(Name) Value.GetType.GetProperty(Name)).FirstOrDefault(Function(P) P IsNot Nothing)
        If Key IsNot Nothing Then Return String.Format("{0}({1})", Value.GetType.Name, Key.GetValue(Value))
        Return Value.ToString
    End Function

    Private Sub RequireSignIn()
        If Not _SignedIn Then Throw New UnauthorizedAccessException("Sign in to Quasavel Live first.")
    End Sub

    Private Sub RequireDiskLogin()
        If String.IsNullOrEmpty(_DiskAccount) Then Throw New UnauthorizedAccessException("The virtual disk is not signed in.")
    End Sub

#End Region

#Region "Folders and sharings"

    Private Shared ReadOnly NotAllowedChars As Char() = "\/:*?""<>|".ToCharArray

    Private Function FindSpace(ByVal UserName As String, ByVal SpaceName As String) As Folder
        If Not String.Equals(UserName, _AccountName, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Return _Spaces.Find(Function(Space) String.Equals(Space.Name, SpaceName, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Function FindFolder(ByVal Folder As Folder, ByVal Id As Guid) As Folder
        If Folder.Id = Id Then Return Folder
        For Each Child As Folder In Folder.Children
            Dim Found As Folder = FindFolder(Child, Id)
            If Found IsNot Nothing Then Return Found
        Next
        Return Nothing
    End Function

    Private Shared Function SpaceOf(ByVal Folder As Folder) As Folder
        While Folder.Parent IsNot Nothing
            Folder = Folder.Parent
        End While
        Return Folder
    End Function

    ''' <summary>
    ''' "Space/Folder/.../Name" of a folder, the space's name first.
    ''' </summary>
    Private Shared Function FolderPath(ByVal Folder As Folder) As String
        Return If(Folder.Parent Is Nothing, Folder.Name, FolderPath(Folder.Parent) & "/" & Folder.Name)
    End Function

    Private Shared Function NameAllowed(ByVal Name As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(Name) AndAlso Name.IndexOfAny(NotAllowedChars) < 0 AndAlso Not Name.Any(Function(C) AscW(C) < 32)
    End Function

    Private Shared Function Normalize(ByVal FilePath As String) As String
        Return FilePath.Replace("\"c, "/"c).TrimEnd("/"c)
    End Function

    Private Shared Function SamePath(ByVal A As String, ByVal B As String) As Boolean
        Return String.Equals(Normalize(A), Normalize(B), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' True when Inner lies inside the folder Outer.
    ''' </summary>
    Private Shared Function IsUnder(ByVal Inner As String, ByVal Outer As String) As Boolean
        Return Normalize(Inner).StartsWith(Normalize(Outer) & "/", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function LeafName(ByVal FilePath As String) As String
        Dim Normalized As String = Normalize(FilePath)
        Return Normalized.Substring(Normalized.LastIndexOf("/"c) + 1)
    End Function

    Private Function SharingsAtOrUnder(ByVal Paths As IEnumerable(Of String)) As IEnumerable(Of Sharing)
        Return _Sharings.Where(Function(Item) Paths.Any(Function(P) SamePath(Item.Path, P) OrElse IsUnder(Item.Path, P)))
    End Function

    Private Sub CreateNewFolder(ByVal e As Channel.CreateNewFolderEventArgs)
        Dim Space As Folder = FindSpace(e.Arguments(0), e.Arguments(1))
        Dim Parent As Folder = If(Space Is Nothing, Nothing, FindFolder(Space, e.Arguments(2)))
        Dim Name As String = e.Arguments(3)
        If Space Is Nothing Then
            e.Result = ResultType.NotFoundSpace
        ElseIf Parent Is Nothing Then
            e.Result = ResultType.NotFoundFolder
        ElseIf Parent.Physical Then
            e.Result = ResultType.IsPhysicalFolder
        ElseIf Not NameAllowed(Name) Then
            e.Result = ResultType.FolderNameNotAllow
        ElseIf Parent.Children.Any(Function(Child) String.Equals(Child.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
            e.Result = ResultType.FolderNameReapet
        Else
            Dim NewFolder As New Folder With {.Id = Guid.NewGuid, .Name = Name, .Parent = Parent}
            Parent.Children.Add(NewFolder)
            e.Arguments(4) = NewFolder.Id
            e.Result = ResultType.Success
        End If
    End Sub

    ''' <summary>
    ''' Renaming a space's root folder renames the space.
    ''' </summary>
    Private Sub RenameFolder(ByVal e As Channel.CreateNewFolderEventArgs)
        Dim Space As Folder = FindSpace(e.Arguments(0), e.Arguments(1))
        Dim Folder As Folder = If(Space Is Nothing, Nothing, FindFolder(Space, e.Arguments(2)))
        Dim Name As String = e.Arguments(3)
        If Space Is Nothing Then
            e.Result = ResultType.NotFoundSpace
        ElseIf Folder Is Nothing Then
            e.Result = ResultType.NotFoundFolder
        ElseIf Folder.Physical Then
            e.Result = ResultType.IsPhysicalFolder
        ElseIf Not NameAllowed(Name) Then
            e.Result = ResultType.FolderNameNotAllow
        ElseIf If(Folder.Parent Is Nothing, _Spaces, Folder.Parent.Children).Any(Function(Other) Other IsNot Folder AndAlso String.Equals(Other.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
            e.Result = ResultType.FolderNameReapet
        Else
            Folder.Name = Name
            e.Result = ResultType.Success
        End If
    End Sub

    ''' <summary>
    ''' Shares every path into every target folder, or none when one check fails.
    ''' </summary>
    Private Sub SetNewSharing(ByVal e As Channel.SetNewSharingEventArgs)
        Dim Paths As String() = e.Arguments(0)
        Dim Targets As New List(Of Folder)
        For Each Target As Object() In e.Arguments(1)
            Dim Space As Folder = FindSpace(Target(1), Target(2))
            Dim Folder As Folder = If(Space Is Nothing, Nothing, FindFolder(Space, Target(0)))
            If Space Is Nothing Then
                e.Result = ResultType.NotFoundSpace
            ElseIf Folder Is Nothing Then
                e.Result = ResultType.NotFoundFolder
            ElseIf Folder.Physical Then
                e.Result = ResultType.IsPhysicalFolder
            ElseIf Paths.Any(Function(P) Not File.Exists(P) AndAlso Not Directory.Exists(P)) Then
                e.Result = ResultType.UnknownError
            ElseIf Paths.Any(Function(P) Folder.Children.Any(Function(Child) String.Equals(Child.Name, LeafName(P), StringComparison.OrdinalIgnoreCase)) OrElse
                                        _Sharings.Any(Function(Item) Item.Folder Is Folder AndAlso String.Equals(LeafName(Item.Path), LeafName(P), StringComparison.OrdinalIgnoreCase))) Then
                e.Result = ResultType.FolderNameReapet
            Else
                Targets.Add(Folder)
                Continue For
            End If
            Return
        Next
        For Each Folder As Folder In Targets
            For Each P As String In Paths
                _Sharings.Add(New Sharing With {.Path = P, .IsDirectory = Directory.Exists(P), .Folder = Folder})
            Next
        Next
        e.Result = ResultType.Success
    End Sub

    ''' <summary>
    ''' Every space's folder tree; a physical folder, or one that already shares one of the paths,
    ''' is grey.
    ''' </summary>
    Private Sub GetCanAddSharingFolders(ByVal e As Channel.ChannelEventArgs)
        Dim Paths As String() = e.Arguments(0)
        Dim Grey As Func(Of Folder, Boolean) = Function(Folder) Folder.Physical OrElse _Sharings.Any(Function(Item) Item.Folder Is Folder AndAlso Paths.Any(Function(P) SamePath(P, Item.Path)))
        Dim Tree As Func(Of Folder, Object()) = Nothing
        Tree = Function(Folder) New Object() {Folder.Id, Folder.Name, Folder.Children.Select(Tree).ToArray, Grey(Folder)}
        e.Result = _Spaces.Select(Function(Space) New Object() {Space.Id, _AccountName, Space.Children.Select(Tree).ToArray, Grey(Space), Space.Name}).ToArray
    End Sub

    Private Sub ShellNewSharing(ByVal e As Channel.ChannelEventArgs)
        Dim Key As String = Guid.NewGuid.ToString("N")
        _NewSharingKeys.Add(Key, e.Arguments(0))
        e.Result = Key
    End Sub

    Private Sub ShellSharingList(ByVal e As Channel.ChannelEventArgs)
        Dim List As List(Of Tuple(Of String, String, String, String, Boolean)) = If(e.Arguments(1), New List(Of Tuple(Of String, String, String, String, Boolean)))
        For Each Item As Sharing In SharingsAtOrUnder(CType(e.Arguments(0), String()))
            List.Add(Tuple.Create(Item.Path, _AccountName, SpaceOf(Item.Folder).Name, FolderPath(Item.Folder) & "/" & LeafName(Item.Path), Not Item.Folder.Physical))
        Next
        e.Arguments(1) = List
    End Sub

    Private Sub RecoverSharingFiles(ByVal e As Channel.ChannelEventArgs)
        Dim List As List(Of Tuple(Of String, String, String, String)) = If(e.Arguments(1), New List(Of Tuple(Of String, String, String, String)))
        For Each Item As Sharing In SharingsAtOrUnder({CStr(e.Arguments(0))})
            List.Add(Tuple.Create(Item.Path, _AccountName, SpaceOf(Item.Folder).Name, FolderPath(Item.Folder) & "/" & LeafName(Item.Path)))
        Next
        e.Arguments(1) = List
    End Sub

    ''' <summary>
    ''' Removes the path's sharing in the user's space; a sharing in a physical folder stays.
    ''' </summary>
    Private Sub RemoveSharing(ByVal e As Channel.ChannelEventArgs)
        Dim Space As Folder = FindSpace(e.Arguments(2), e.Arguments(3))
        ' Sharings in physical folders stay; asking to remove only such sharings is refused.
        Dim InSpace As List(Of Sharing) = _Sharings.Where(Function(Item) SamePath(Item.Path, e.Arguments(0)) AndAlso SpaceOf(Item.Folder) Is Space).ToList
        Dim Matches As List(Of Sharing) = InSpace.Where(Function(Item) Not Item.Folder.Physical).ToList
        If Matches.Count = 0 AndAlso InSpace.Count > 0 Then Throw New InvalidOperationException("A sharing in a physical folder cannot be removed.")
        _Sharings.RemoveAll(AddressOf Matches.Contains)
        e.Result = Matches.Count
    End Sub

    Private Sub EnableDevelopMode(ByVal e As Channel.ChannelEventArgs)
        e.Result = Directory.CreateDirectory(Path.Combine(DiskFolder, "$Test")).FullName
    End Sub

    Private Sub DisableDevelopMode(ByVal e As Channel.ChannelEventArgs)
        Dim TestFolder As String = Path.Combine(DiskFolder, "$Test")
        If Directory.Exists(TestFolder) Then Directory.Delete(TestFolder, True)
        e.Result = Directory.Exists(TestFolder)
    End Sub

#End Region

#Region "Sign-in, computers"

    ''' <summary>
    ''' The sign-in page sends "account:password" (UTF-8); only the seeded account's pair passes.
    ''' </summary>
    Private Sub UILogin(ByVal e As Channel.ChannelEventArgs)
        Dim Data As String = Encoding.UTF8.GetString(e.Arguments(1))
        Dim Separator As Integer = Data.IndexOf(":"c)
        Dim Accepted As Boolean = Separator > 0 AndAlso String.Equals(Data.Substring(0, Separator), _AccountName, StringComparison.OrdinalIgnoreCase) AndAlso Data.Substring(Separator + 1) = _Password
        If Accepted Then _SignedIn = True
        e.Result = Accepted
    End Sub

    Private Sub VirtualDiskLogin(ByVal e As Channel.ChannelEventArgs)
        RequireSignIn()
        _StartWithWindows = e.Arguments(1)
        _ListType = e.Arguments(2)
        _DiskAccount = _AccountName
        _Initialized = True
        If Not _Downloading Then
            _Downloading = True
            Call New Thread(AddressOf DownloadApps) With {.IsBackground = True}.Start()
        End If
        e.Result = _DiskAccount
    End Sub

    Private Sub GetComputers(ByVal e As Channel.ChannelEventArgs)
        RequireSignIn()
        e.Result = _Spaces.Select(Function(Space) Space.Name).ToArray
    End Sub

    Private Function MachineComputers() As String()
        Return _Computers.Keys.Where(Function(Name) Name.StartsWith(_Machine & "\", StringComparison.OrdinalIgnoreCase)).ToArray
    End Function

    Private Sub GetMachineComputers(ByVal e As Channel.ChannelEventArgs)
        RequireSignIn()
        If FindSpace(_AccountName, e.Arguments(1)) Is Nothing Then Throw New ArgumentException(String.Format("No space {0}.", e.Arguments(1)))
        e.Result = MachineComputers.Length
    End Sub

    ''' <summary>
    ''' Moves the whole machine, or only this computer (the machine's first), into the space.
    ''' </summary>
    Private Sub Move(ByVal e As Channel.ChannelEventArgs, ByVal WholeMachine As Boolean)
        RequireSignIn()
        Dim Space As Folder = FindSpace(_AccountName, e.Arguments(1))
        If Space Is Nothing Then Throw New ArgumentException(String.Format("No space {0}.", e.Arguments(1)))
        Dim Moved As String() = If(WholeMachine, MachineComputers, MachineComputers.Take(1).ToArray)
        For Each Name As String In Moved
            _Computers(Name) = Space.Name
        Next
        _Initialized = True
        e.Result = String.Join(", ", Moved.Select(Function(Name) String.Format("{0} in {1}", Name, _Computers(Name))))
    End Sub

#End Region

#Region "App catalogue"

    Private Function CatalogueApp(ByVal EnglishName As String) As XElement
        Return _Catalogue.Elements("App").FirstOrDefault(Function(App) String.Equals(App.@EnglishName, EnglishName, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function ReadData(ByVal RelativePath As String) As Byte()
        Return File.ReadAllBytes(Path.Combine(_DataFolder, RelativePath))
    End Function

    ''' <summary>
    ''' Every catalogue app by English name, and the account's categories over them; names in the
    ''' language LCID where the seed has it.
    ''' </summary>
    Private Function BuildCatalogue(ByVal LCID As Integer) As Tuple(Of Dictionary(Of String, Channel.AppList), Channel.AppListCategory())
        Dim Apps As New Dictionary(Of String, Channel.AppList)(StringComparer.OrdinalIgnoreCase)
        For Each App As XElement In _Catalogue.Elements("App")
            Apps.Add(App.@EnglishName, New Channel.AppList With {
                .EnglishName = App.@EnglishName,
                .Name = If(CStr(App.@Lcid) = CStr(LCID), App.@Name, App.@EnglishName),
                .DefaultExecutePath = App.@DefaultExecutePath,
                .Introduction = App.@Introduction,
                .ScreenShotList = If(App.@ScreenShots Is Nothing, Nothing, App.@ScreenShots.Split(" "c)),
                .Icon = ReadData(App.@Icon),
                .Shortcuts = App.Elements("Shortcut").Select(Function(Shortcut) New Channel.AppList.Shortcut With {.Name = Shortcut.@Name, .Path = Shortcut.@Path}).ToArray})
        Next
        Dim Categories As Channel.AppListCategory() = Array.ConvertAll(_Categories.ToArray, Function(Category) New Channel.AppListCategory(Category.ID, Category.Caption, Category.Background) With {
            .IsActive = Category.IsActive, .ListOpen = Category.ListOpen,
            .Apps = Category.Apps.Where(Function(Item) Apps.ContainsKey(Item.Item1)).Select(Function(Item) Tuple.Create(Apps(Item.Item1), Item.Item2)).ToArray})
        For Each App As Channel.AppList In Apps.Values
            App.Categories = Categories.Where(Function(Category) Category.Apps.Any(Function(Item) Item.Item1 Is App)).ToArray
        Next
        Return Tuple.Create(Apps, Categories)
    End Function

    Private Sub GetAppList(ByVal e As Channel.ChannelEventArgs)
        RequireDiskLogin()
        e.Result = BuildCatalogue(e.Arguments(1)).Item2
    End Sub

    Private Sub GetAllAppList(ByVal e As Channel.ChannelEventArgs)
        Dim LCID As Integer = e.Arguments(1)
        Dim Apps As Dictionary(Of String, Channel.AppList) = BuildCatalogue(LCID).Item1
        e.Result = _Catalogue.Elements("Category").Select(Function(Category) New Channel.AppSystemCategory With {
            .ID = New Guid(Category.@Id),
            .Caption = If(CStr(Category.@Lcid) = CStr(LCID), Category.@LocalCaption, Category.@Caption),
            .Apps = Category.Elements("App").Select(Function(App) Apps(App.@EnglishName)).ToArray}).ToArray
    End Sub

    ''' <summary>
    ''' The sent list replaces the account's; categories kept by ID keep their apps.
    ''' </summary>
    Private Sub UpdateAppListCategories(ByVal e As Channel.ChannelEventArgs)
        RequireDiskLogin()
        Dim NewList As New List(Of UserCategory)
        For Each Category As Channel.AppListCategory In e.Arguments(1)
            Dim Item As New UserCategory With {.ID = Category.ID, .Caption = Category.Caption, .Background = Category.BackgroundImageFileName, .IsActive = Category.IsActive, .ListOpen = Category.ListOpen}
            Dim Old As UserCategory = _Categories.Find(Function(C) C.ID = Category.ID)
            If Old IsNot Nothing Then Item.Apps.AddRange(Old.Apps)
            NewList.Add(Item)
        Next
        _Categories = NewList
        e.Result = String.Join(", ", NewList.Select(Function(Category) String.Format("{0} ({1} apps)", Category.Caption, Category.Apps.Count)))
    End Sub

    ''' <summary>
    ''' The app is in exactly the listed categories afterwards; ids of no category are left out.
    ''' </summary>
    Private Sub UpdateAppCategories(ByVal e As Channel.ChannelEventArgs)
        RequireDiskLogin()
        Dim EnglishName As String = e.Arguments(1)
        If CatalogueApp(EnglishName) Is Nothing Then Throw New ArgumentException(String.Format("No app {0}.", EnglishName))
        Dim Ids As Guid() = e.Arguments(2)
        For Each Category As UserCategory In _Categories
            Dim Listed As Boolean = Ids.Contains(Category.ID)
            Dim Holds As Boolean = Category.Apps.Any(Function(Item) String.Equals(Item.Item1, EnglishName, StringComparison.OrdinalIgnoreCase))
            If Holds AndAlso Not Listed Then
                Category.Apps.RemoveAll(Function(Item) String.Equals(Item.Item1, EnglishName, StringComparison.OrdinalIgnoreCase))
            ElseIf Listed AndAlso Not Holds Then
                Category.Apps.Add(Tuple.Create(EnglishName, Date.UtcNow))
            End If
        Next
        e.Result = String.Join(", ", _Categories.Where(Function(Category) Category.Apps.Any(Function(Item) Item.Item1 = EnglishName)).Select(Function(Category) Category.Caption))
    End Sub

    Private Function OpenWithOf(ByVal App As XElement) As IEnumerable(Of Channel.OpenWithAppWithExtensions)
        Return App.Elements("OpenWith").Select(Function(OpenWith) New Channel.OpenWithAppWithExtensions With {
            .AppName = App.@EnglishName,
            .Description = OpenWith.@Description,
            .CompanyName = OpenWith.@CompanyName,
            .FileDescription = OpenWith.@FileDescription,
            .ExecutablePath = OpenWith.@ExecutablePath,
            .Command = OpenWith.@Command,
            .Icon = ReadData(App.@Icon),
            .DDEExec = If(OpenWith.@DDECommand Is Nothing, Nothing, New Channel.OpenWithApp.DDEExecData With {
                .Command = OpenWith.@DDECommand, .Application = OpenWith.@DDEApplication, .Topic = OpenWith.@DDETopic, .Ifexec = OpenWith.@DDEIfexec}),
            .DefaultIcon = If(OpenWith.@IconPath Is Nothing, Nothing, New Channel.OpenWithApp.IconData With {.IconPath = OpenWith.@IconPath, .Index = CInt(OpenWith.@IconIndex)}),
            .Extensions = OpenWith.@Extensions.Split(","c)})
    End Function

    ''' <summary>
    ''' (0) the entries naming the extension, (1) those for any file ("*"); ProcessId -1 searches
    ''' the whole catalogue, another one the apps of the account's categories.
    ''' </summary>
    Private Sub GetOpenWithAppList(ByVal e As Channel.ChannelEventArgs)
        Dim Extension As String = CStr(e.Arguments(1)).TrimStart("."c).ToLower
        Dim Apps As IEnumerable(Of XElement) = _Catalogue.Elements("App")
        If e.Arguments(0) <> -1 Then
            Apps = Apps.Where(Function(App) Not String.IsNullOrEmpty(_DiskAccount) AndAlso _Categories.Any(Function(Category) Category.Apps.Any(Function(Item) Item.Item1 = App.@EnglishName)))
        End If
        Dim Entries As List(Of Channel.OpenWithAppWithExtensions) = Apps.SelectMany(AddressOf OpenWithOf).ToList
        Dim Named As New List(Of Channel.OpenWithApp)(Entries.Where(Function(Entry) Entry.Extensions.Contains(Extension)))
        Dim AnyFile As New List(Of Channel.OpenWithApp)(Entries.Where(Function(Entry) Entry.Extensions.Contains("*") AndAlso Not Named.Contains(Entry)))
        e.Result = New Channel.OpenWithApp()() {Named.ToArray, AnyFile.ToArray}
    End Sub

    Private Sub GetAppOpenActionsWithExtensions(ByVal e As Channel.ChannelEventArgs)
        Dim App As XElement = CatalogueApp(e.Arguments(1))
        If App Is Nothing Then Return
        e.Result = New Channel.AppOpenActionsWithExtensions With {
            .AppName = If(CStr(App.@Lcid) = CStr(e.Arguments(2)), App.@Name, App.@EnglishName),
            .OpenWithAppWithExtensions = OpenWithOf(App).ToArray}
    End Sub

    ''' <summary>
    ''' Each counter grows by its rate for the time since the last call.
    ''' </summary>
    Private Sub GetAppFlowDatas(ByVal e As Channel.ChannelEventArgs)
        Dim Now As Date = Date.UtcNow
        Dim Seconds As Double = (Now - _TrafficTime).TotalSeconds
        _TrafficTime = Now
        For Each Counter As Traffic In _Traffic
            Counter.Upload += CLng(Counter.UploadRate * Seconds)
            Counter.Download += CLng(Counter.DownloadRate * Seconds)
        Next
        e.Result = _Traffic.Select(Function(Counter) New Channel.AppFlowData With {
            .AppName = Counter.AppName, .ProcessPath = Counter.ProcessPath,
            .LastSecondUploadBytes = CLng(Counter.UploadRate * Math.Min(Seconds, 1)), .LastSecondDownloadBytes = CLng(Counter.DownloadRate * Math.Min(Seconds, 1)),
            .UploadBytes = Counter.Upload, .DownloadBytes = Counter.Download}).ToArray
    End Sub

#End Region

#Region "Components and virtual disk cache"

    ''' <summary>
    ''' Copies Source to Target in 1 KB pieces paced at the byte rate; False when Cancelled says so.
    ''' </summary>
    Private Function CopyFile(ByVal Source As String, ByVal Target As String, ByVal Progress As Action(Of Integer), ByVal Cancelled As Func(Of Boolean)) As Boolean
        Directory.CreateDirectory(Path.GetDirectoryName(Target))
        Dim Buffer(1023) As Byte
        Using Input As FileStream = File.OpenRead(Source), Output As FileStream = File.Create(Target)
            Do
                If Cancelled() Then Return False
                Dim Count As Integer = Input.Read(Buffer, 0, Buffer.Length)
                If Count = 0 Then Return True
                Output.Write(Buffer, 0, Count)
                SyncLock _Lock
                    Progress(Count)
                End SyncLock
                Thread.Sleep(CInt(1000L * Count / _Rate))
            Loop
        End Using
    End Function

    ''' <summary>
    ''' The update's figures, set before the channel is served so that no caller sees an empty update.
    ''' </summary>
    Public Sub CountComponents()
        Dim Components As XElement() = _Seed.Element("Components").Elements("Component").ToArray
        _Status.AllComponentCount = Components.Length
        _Status.DownloadSize = Components.Sum(Function(Component) New FileInfo(Path.Combine(_DataFolder, Component.@File)).Length)
    End Sub

    ''' <summary>
    ''' Downloads (copies) each component's file into the components folder, then installs it by
    ''' giving it its name; OnCancelUpdate stops it.
    ''' </summary>
    Public Sub InstallComponents()
        Dim Components As XElement() = _Seed.Element("Components").Elements("Component").ToArray
        For Each Component As XElement In Components
            SyncLock _Lock
                _Status.InstallingComponentName = Component.@Name
            End SyncLock
            Dim Target As String = Path.Combine(_ComponentsFolder, Path.GetFileName(Component.@File))
            If Not CopyFile(Path.Combine(_DataFolder, Component.@File), Target & ".download", Sub(Count) _Status.DownloadedSize += Count, Function() _CancelUpdate) Then Exit For
            File.Delete(Target)
            File.Move(Target & ".download", Target)
            SyncLock _Lock
                _Status.InstalledComponentCount += 1
            End SyncLock
        Next
        SyncLock _Lock
            _Status.Completed = True
            Log("Components: {0} of {1} installed in {2}{3}", _Status.InstalledComponentCount, _Status.AllComponentCount, _ComponentsFolder, If(_CancelUpdate, " (update cancelled)", String.Empty))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Caches every catalogue app's files in the disk folder's $Apps, one download per app.
    ''' </summary>
    Private Sub DownloadApps()
        Dim Index As Integer = 0
        For Each App As XElement In _Catalogue.Elements("App").ToArray
            Index += 1
            Dim Source As String = Path.Combine(_DataFolder, App.@Files)
            Dim Files As String() = Directory.GetFiles(Source, "*", SearchOption.AllDirectories)
            Dim Download As New Channel.VirtualDiskDownload With {.Index = Index.ToString, .AppName = App.@EnglishName, .Length = Files.Sum(Function(F) New FileInfo(F).Length)}
            SyncLock _Lock
                _Downloads.Add(Download)
            End SyncLock
            Dim Started As Date = Date.UtcNow
            For Each F As String In Files
                CopyFile(F, Path.Combine(DiskFolder, "$Apps", App.@EnglishName, F.Substring(Source.Length).TrimStart("/"c, "\"c)), Sub(Count)
                                                                                                                                      Download.Position += Count
                                                                                                                                      Download.Speed = CLng(Download.Position / Math.Max((Date.UtcNow - Started).TotalSeconds, 0.001))
                                                                                                                                  End Sub, Function() False)
            Next
            SyncLock _Lock
                Log("Virtual disk cached {0}: {1} bytes", App.@EnglishName, Download.Position)
            End SyncLock
        Next
    End Sub

#End Region

End Class
