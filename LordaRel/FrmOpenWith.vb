' Shows an "Open with" dialog for one file and launches the chosen program on it. The constructor
' starts GetList on a worker thread. GetList fetches the service's app list, falling back to a
' cached copy on disk, then hands the result to UpdateList on the UI thread. UpdateList merges
' that list with the locally registered programs. OK reads the selected item's Tag, puts the file
' path into the command and launches it on its own thread, using DDE when the app defines it.
' Toggling ShowAllAppCheckBox runs GetList again, and only the load matching the box's current
' state is shown.
Imports Quasavel
Imports Quasavel.Win32

Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class FrmOpenWith
    ''' <summary>
    ''' Absolute path of the file to open. It is set in the constructor before the first GetList
    ''' thread starts, and later read from worker threads as well as the UI thread.
    ''' </summary>
    Private ReadOnly _FilePath As String

    ''' <summary>
    ''' Handles both the OK button and a double-click, and does nothing when no item is selected.
    ''' Every item's Tag is an OpenWithList.App, including items added by Browse, so the DirectCast
    ''' holds.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click, AppListView.DoubleClick
        If AppListView.SelectedItems.Count > 0 Then
            Dim App As OpenWithList.App = DirectCast(AppListView.SelectedItems.Item(0).Tag, OpenWithList.App)
            Dim ProcessInfo As ProcessStartInfo
            ' With UseRunDll, rundll32 gets the quoted executable and then the command, e.g.
            ' "C:\x.dll",Entry %1.
            If App.Command.UseRunDll Then
                ProcessInfo = New ProcessStartInfo(Environment.ExpandEnvironmentVariables("%SystemRoot%\system32\rundll32.exe"), String.Format("""{0}"",{1}", App.Command.ExecutablePath, App.Command.Command))
            Else
                ProcessInfo = New ProcessStartInfo(App.Command.ExecutablePath, App.Command.Command)
            End If
            ' Strips %2, %3 and so on, stepping up until the first number not present. With "%1 %2
            ' %4", %2 is removed and the loop stops at %3, so %4 stays. This runs before the file
            ' path goes in, so a "%20" in the path is kept.
            Dim i As Integer = 2
            Do While ProcessInfo.Arguments.Contains(String.Format("%{0}", i))
                ProcessInfo.Arguments = ProcessInfo.Arguments.Replace(String.Format("%{0}", i), String.Empty)
                i += 1
            Loop
            ' The quoted form is replaced first so the path is not quoted twice. A command of "%1"
            ' becomes "C:\a b.txt", and the next line then finds no bare %1 left. A bare %1 gets
            ' quotes added, so paths with spaces stay a single argument.
            ProcessInfo.Arguments = ProcessInfo.Arguments.Replace("""%1""", String.Format("""{0}""", _FilePath))
            ProcessInfo.Arguments = ProcessInfo.Arguments.Replace("%1", String.Format("""{0}""", _FilePath))
            ' The launch runs on its own thread so the dialog can close without waiting for it.
            ' Any exception there is reported as a failed open.
            Dim Opener As New Thread(
                Sub()
                    Try
                        If App.DDE IsNot Nothing Then
                            Dim DDECommand As String = App.DDE.Command
                            ' The lambda reuses the captured counter i and resets it, because the
                            ' outer loop has already moved it past 2.
                            i = 2
                            Do While DDECommand.Contains(String.Format("%{0}", i))
                                DDECommand = DDECommand.Replace(String.Format("%{0}", i), String.Empty)
                                i += 1
                            Loop
                            ' The DDE command gets the bare path, not quoted as on the command
                            ' line, after %2 and on are stripped.
                            DDECommand = DDECommand.Replace("%1", _FilePath)
                            ' ProcessInfo goes along with the DDE settings. A False result is
                            ' reported with the same message as an exception.
                            If Not Helper.OpenFileDDE(ProcessInfo, DDECommand, App.DDE.Application, App.DDE.Topic, App.DDE.Ifexec) Then
                                MsgBox(Resource.My.Resources.UI.OpenFileFailed, MsgBoxStyle.Information)
                            End If
                        Else
                            ' Only an empty or blank argument string gets the quoted path. A
                            ' command with other arguments but no %1 is launched without the file.
                            If String.IsNullOrWhiteSpace(ProcessInfo.Arguments) Then
                                ProcessInfo.Arguments = String.Format("""{0}""", _FilePath)
                            End If
                            Process.Start(ProcessInfo)
                        End If
                    Catch
                        MsgBox(Resource.My.Resources.UI.OpenFileFailed, MsgBoxStyle.Information)
                    End Try
                End Sub
            )
            ' The thread is started before SetDefault and Close. Its closure keeps App,
            ' ProcessInfo and _FilePath, so closing the form does not cancel the launch.
            Opener.Start()
            If AlwaysUseCheckBox.Checked Then
                ' The key is the extension with its dot, e.g. ".txt". The constructor enables this
                ' box only when the path has an extension.
                App.SetDefault(Path.GetExtension(_FilePath))
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <param name="FilePath">絕對路徑</param>
    Public Sub New(ByVal FilePath As String)
        ' 設計工具需要此呼叫。
        InitializeComponent()
        Me.SetIcon()
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Me.Text = Resource.My.Resources.UI.OpenWith

        DescriptionLabel.Text = Resource.My.Resources.UI.OpenWithDescriptionLabel
        FileNameLabel.Text = Resource.My.Resources.UI.OpenWithFileNameLabel
        AppListView.Groups(0).Header = Resource.My.Resources.UI.RecommendedProgramsListViewGroup
        AppListView.Groups(1).Header = Resource.My.Resources.UI.OtherProgramsListViewGroup
        ShowAllAppCheckBox.Text = Resource.My.Resources.UI.OpenWithShowAllAppCheckBox
        AlwaysUseCheckBox.Text = Resource.My.Resources.UI.OpenWithAlwaysUseCheckBox
        ' SetDefault is keyed by extension, so "Always use" is unavailable for a file without one.
        AlwaysUseCheckBox.Enabled = Path.HasExtension(FilePath)
        BrowseButton.Text = Resource.My.Resources.Resources.Browse
        OK_Button.Text = Resource.My.Resources.Resources.OK
        Cancel_Button.Text = Resource.My.Resources.Resources.Cancel
        OpenFileDialog.Title = Resource.My.Resources.UI.OpenWithOpenFileDialogTitle
        OpenFileDialog.Filter = Resource.My.Resources.UI.OpenWithOpenFileDialogFilter
        IconPictureBox.Image = Resource.My.Resources.Resources.DocFind
        ' The label resource is used as a format string whose {0} receives the bare file name.
        FileNameLabel.Text = String.Format(FileNameLabel.Text, Path.GetFileName(FilePath))

        Me._FilePath = FilePath

        ' The first load asks for the recommended set (AllApp False) so the constructor returns
        ' without waiting for the service.
        Dim GetListThread As Thread = New Thread(AddressOf Me.GetList)
        GetListThread.Start(False)
    End Sub

    ''' <summary>
    ''' Runs on a worker thread started with a Boolean AllApp argument. It ends by posting its
    ''' result to the UI thread, never touching controls directly.
    ''' </summary>
    Private Sub GetList(ByVal AllApp As Boolean)
        Dim Cache As IPCCore.Channel.OpenWithApp()() = Nothing
        Dim Channel As IPCCore.Channel = IPCCore.Channel.GetChannel()
        If Channel IsNot Nothing Then
            Dim PID As Integer = Process.GetCurrentProcess().Id
            Dim Account As String = Channel.OnGetVirtualDiskAccount(PID)
            If Not String.IsNullOrWhiteSpace(Account) Then
                Dim CacheFilePath As String
                Dim Ext As String = Path.GetExtension(_FilePath)
                ' For the extension ".txt" this gives ApplicationData\Quasavel\Quasavel
                ' Live\OpenWith\<account>\txt. The same file is used whether all apps or only
                ' recommended ones were requested.
                CacheFilePath = String.Format("{0}\Quasavel\Quasavel Live\OpenWith\{1}\{2}", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Account, Ext.Trim("."c))
                Try
                    ' -1 asks for all apps, and the current PID asks for the recommended set.
                    ' After each successful call the cache file is rewritten with the new list.
                    Cache = Channel.OnGetOpenWithAppList(If(AllApp, -1, PID), Ext, Globalization.CultureInfo.CurrentUICulture.LCID)
                    If Not Directory.Exists(Path.GetDirectoryName(CacheFilePath)) Then
                        Directory.CreateDirectory(Path.GetDirectoryName(CacheFilePath))
                    End If
                    File.WriteAllBytes(CacheFilePath, SerializationHelper.Serialize(Cache))
                Catch
                    ' If the service call or the write fails, the last saved list is read back. If
                    ' that also fails, Cache stays Nothing and only local programs are listed.
                    Try
                        If File.Exists(CacheFilePath) Then
                            Cache = DirectCast(SerializationHelper.Deserialize(File.ReadAllBytes(CacheFilePath)), IPCCore.Channel.OpenWithApp()())
                        End If
                    Catch
                    End Try
                End Try
            End If
            ' BeginInvoke needs a window handle, and this thread can finish before the form is
            ' shown, so it polls every 50 ms until the handle exists.
            Do Until Me.IsHandleCreated
                Thread.Sleep(50)
            Loop
            ' The drive letter is fetched on the worker thread. The AllApp check runs on the UI
            ' thread against the box's state at that moment, so a stale load is dropped.
            BeginInvoke(New Action(Of String, Char, IPCCore.Channel.OpenWithApp()())(Sub(FilePath, DriveLetter, List) If AllApp = ShowAllAppCheckBox.Checked Then UpdateList(FilePath, DriveLetter, List)), _FilePath, Channel.OnGetVirtualDiskDriveLetter(), Cache)
        Else
            Do Until Me.IsHandleCreated
                Thread.Sleep(50)
            Loop
            ' Without the service there is no virtual disk, so no drive letter marks Quasavel apps.
            BeginInvoke(New Action(Of String, Char, IPCCore.Channel.OpenWithApp()())(Sub(FilePath, DriveLetter, List) If AllApp = ShowAllAppCheckBox.Checked Then UpdateList(FilePath, DriveLetter, List)), _FilePath, Nothing, Cache)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. It clears the list, then adds service apps, local apps for the
    ''' extension, and other local apps, in that order. List(0) feeds the recommended group and
    ''' List(1) feeds the other group.
    ''' </summary>
    Private Sub UpdateList(ByVal FilePath As String, ByVal DriveLetter As Char, ByVal List As IPCCore.Channel.OpenWithApp()())
        ProgressBar.Visible = False
        AppListView.Items.Clear()
        Dim LocalList As OpenWithList = OpenWithList.GetOpenWithList(Path.GetExtension(FilePath), False)
        ' With drive letter Q the pattern is ^Q:\\\$(Apps|Test), matching paths such as
        ' "Q:\$Apps\..." or "Q:\$Test..." in any case.
        Dim QuasavelApp As New Regex(String.Format("^{0}:\\\$(Apps|Test)", DriveLetter), RegexOptions.IgnoreCase)
        ' Service paths are built as ProgramPath & AppName & the service's ExecutablePath (or icon
        ' path), joined with no separator added.
        Dim ProgramPath As String = String.Format("{0}:\$Apps\", DriveLetter)
        If List IsNot Nothing Then
            For i As Integer = 0 To 1
                ' The lambda uses a per-iteration copy of the group index.
                Dim j As Integer = i
                AppListView.Items.AddRange(
                    Array.ConvertAll(List(i),
                        Function(ServiceApp As IPCCore.Channel.OpenWithApp) As ListViewItem
                            Dim FriendlyAppName As String = If(String.IsNullOrWhiteSpace(ServiceApp.Description), System.IO.Path.GetFileName(ServiceApp.ExecutablePath), ServiceApp.Description)
                            ' The icon bytes from the service are decoded into a bitmap, stored
                            ' under the friendly name, and that same key is the item's image key.
                            IconImageList.Images.Add(FriendlyAppName, New Bitmap(New MemoryStream(ServiceApp.Icon)))
                            Dim Item As New ListViewItem({FriendlyAppName, ServiceApp.CompanyName, "Quasavel App"}, FriendlyAppName, AppListView.Groups(j))
                            Item.Tag = New OpenWithList.App(
                                New OpenWithList.App.ProgId(String.Empty, String.Empty, ServiceApp.FileDescription),
                                FriendlyAppName,
                                ServiceApp.CompanyName,
                                New OpenWithList.Command(String.Format("{0}{1}{2}", ProgramPath, ServiceApp.AppName, ServiceApp.ExecutablePath), ServiceApp.Command),
                                If(ServiceApp.DDEExec Is Nothing, Nothing, New OpenWithList.DDEExec(ServiceApp.DDEExec.Command, ServiceApp.DDEExec.Application, ServiceApp.DDEExec.Topic, ServiceApp.DDEExec.Ifexec)),
                                If(ServiceApp.DefaultIcon Is Nothing, Nothing, New Helper.ResourcePath(String.Format("{0}{1}{2}", ProgramPath, ServiceApp.AppName, ServiceApp.DefaultIcon.IconPath), ServiceApp.DefaultIcon.Index)),
                                False)
                            Return Item
                        End Function
                    )
                )
            Next
        End If
        ' Programs registered for the extension go to the recommended group. Their kind column
        ' uses the regex, so both $Apps and $Test paths count as Quasavel apps.
        AppListView.Items.AddRange(
            Array.ConvertAll(LocalList.AppForExt,
                Function(App As OpenWithList.App) As ListViewItem
                    IconImageList.Images.Add(App.FriendlyAppName, System.Drawing.Icon.ExtractAssociatedIcon(GetPath(App.Command)))
                    Dim item As New ListViewItem({App.FriendlyAppName, App.CompanyName, If(QuasavelApp.IsMatch(App.Command.ExecutablePath), Resource.My.Resources.UI.QuasavelApp, Resource.My.Resources.UI.LocalApp)}, App.FriendlyAppName, AppListView.Groups(0))
                    item.Tag = App
                    Return item
                End Function
            )
        )
        AppListView.Items.AddRange(
            Array.ConvertAll(LocalList.OtherApps,
                Function(App As OpenWithList.App) As ListViewItem
                    IconImageList.Images.Add(App.FriendlyAppName, System.Drawing.Icon.ExtractAssociatedIcon(GetPath(App.Command)))
                    ' Here the kind column uses a prefix test against ProgramPath, so only paths
                    ' under $Apps are labelled Quasavel apps.
                    Dim item As New ListViewItem({App.FriendlyAppName, App.CompanyName, If(App.Command.ExecutablePath.StartsWith(ProgramPath, StringComparison.OrdinalIgnoreCase), Resource.My.Resources.UI.QuasavelApp, Resource.My.Resources.UI.LocalApp)}, App.FriendlyAppName, AppListView.Groups(1))
                    item.Tag = App
                    Return item
                End Function
            )
        )
    End Sub

    ''' <summary>
    ''' Uses the expanded ExecutablePath when it exists after environment expansion. Otherwise it
    ''' uses the first existing entry of Paths. If neither exists, the unexpanded ExecutablePath is
    ''' returned.
    ''' </summary>
    Private Function GetPath(ByVal Command As OpenWithList.Command) As String
        Dim Result As String = Command.ExecutablePath
        If Not System.IO.File.Exists(Environment.ExpandEnvironmentVariables(Result)) Then
            ' Entries of Paths are tested as they are, without environment expansion.
            For Each Path As String In Command.Paths
                If System.IO.File.Exists(Path) Then
                    Result = Path
                    Exit For
                End If
            Next
        Else
            Result = Environment.ExpandEnvironmentVariables(Result)
        End If
        Return Result
    End Function

    Private Sub AppListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AppListView.SelectedIndexChanged
        ' OK is enabled only while an item is selected, which keeps OK_Button_Click's own check
        ' from being the only guard.
        OK_Button.Enabled = AppListView.SelectedItems.Count > 0
    End Sub

    Private Sub FrmOpenWith_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Gives the list view the Explorer visual style.
        Uxtheme.SetWindowTheme(AppListView.Handle, "Explorer", Nothing)
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Each toggle starts a new load. Only a load for the box's current state updates the list,
    ''' so an older load that ends later cannot overwrite it. The progress bar stays up until
    ''' UpdateList hides it.
    ''' </summary>
    Private Sub ShowAllAppCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowAllAppCheckBox.CheckedChanged
        Dim GetListThread As New Thread(AddressOf Me.GetList)
        ' The thread gets the box's new state, which becomes the AllApp it later compares against.
        ' The progress bar is shown until a matching UpdateList hides it.
        GetListThread.Start(ShowAllAppCheckBox.Checked)
        ProgressBar.Visible = True
    End Sub

    Private Sub BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        If OpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The file's description and company name fill the name and company columns, with the
            ' file name as the fallback name.
            Dim Ver As FileVersionInfo = FileVersionInfo.GetVersionInfo(OpenFileDialog.FileName)
            Dim FriendlyAppName As String
            If Ver Is Nothing OrElse String.IsNullOrWhiteSpace(Ver.FileDescription) Then
                FriendlyAppName = Path.GetFileName(OpenFileDialog.FileName)
            Else
                FriendlyAppName = Ver.FileDescription
            End If
            IconImageList.Images.Add(FriendlyAppName, Icon.ExtractAssociatedIcon(OpenFileDialog.FileName))
            Dim Item As New ListViewItem(New String() {FriendlyAppName, If(Ver Is Nothing, String.Empty, Ver.CompanyName)}, FriendlyAppName, AppListView.Groups(1))
            ' The command "%1" in quotes lets OK_Button_Click put in the quoted file path. No DDE
            ' or icon is set. UpdateList clears all items, so a browsed entry disappears on the
            ' next reload.
            Item.Tag = New OpenWithList.App(New OpenWithList.App.ProgId(String.Empty, String.Empty, String.Empty), FriendlyAppName, If(Ver Is Nothing, String.Empty, Ver.CompanyName), New OpenWithList.Command(OpenFileDialog.FileName, """%1"""), Nothing, Nothing, False)
            AppListView.Items.Add(Item)
            ' Selecting the item raises SelectedIndexChanged, which enables OK.
            Item.Selected = True
        End If
    End Sub
End Class
