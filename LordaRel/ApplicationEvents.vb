Imports Microsoft.VisualBasic.ApplicationServices
Imports Quasavel.IPCCore

<Assembly: Runtime.CompilerServices.InternalsVisibleTo("Quasavel.Tests")>

Namespace My
    ''' <summary>
    ''' The start of LordaRel. Startup waits for the service, shows its component update, asks for
    ''' the first-run init and starts showing the virtual disk's cache downloads; OnCreateMainForm
    ''' opens the window the first argument names; an unhandled exception is sent to the exception
    ''' collection service of app.config.
    ''' </summary>
    Partial Friend Class MyApplication
        Private ServiceChannel As Channel
        Private DownloadCache As FrmVirtualDiskDownloadCache
        Friend WithEvents DownloadTimer As New Timer With {.Interval = 1000}

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
            Connect()
            InstallComponents()
            FirstRunInit()
            DownloadCache = New FrmVirtualDiskDownloadCache
            DownloadTimer.Start()
        End Sub

        ''' <summary>
        ''' Shows FrmWaitingConnection, which offers the offline mode, until GetChannel answers.
        ''' </summary>
        Friend Sub Connect()
            ServiceChannel = Channel.GetChannel()
            If ServiceChannel Is Nothing Then
                Using Waiting As New FrmWaitingConnection(True), RetryTimer As New Timer With {.Interval = 500}
                    AddHandler RetryTimer.Tick, Sub()
                                                    ServiceChannel = Channel.GetChannel()
                                                    If ServiceChannel Is Nothing Then Return
                                                    RetryTimer.Stop()
                                                    Waiting.Launched = True
                                                    Waiting.Close()
                                                End Sub
                    RetryTimer.Start()
                    Waiting.ShowDialog()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Shows FrmInstallComponents while the service updates its components.
        ''' </summary>
        Friend Sub InstallComponents()
            Dim Status As Channel.ComponentsUpdateStatus = ServiceChannel.OnGetComponentsUpdateStatus()
            If Status Is Nothing OrElse Status.Completed Then Return
            Using Installing As New FrmInstallComponents(Status.DownloadSize, Status.AllComponentCount), PollTimer As New Timer With {.Interval = 200}
                Dim ShowStatus = Sub()
                                     Installing.SetInstallingComponentName(Status.InstallingComponentName)
                                     Installing.DownloadingSize = Status.DownloadedSize
                                     Installing.InstalledComponentCount = Status.InstalledComponentCount
                                 End Sub
                AddHandler PollTimer.Tick, Sub()
                                               Status = ServiceChannel.OnGetComponentsUpdateStatus()
                                               ShowStatus()
                                               If Not Status.Completed Then Return
                                               PollTimer.Stop()
                                               Installing.Close()
                                           End Sub
                ShowStatus()
                PollTimer.Start()
                Installing.ShowDialog()
            End Using
        End Sub

        ''' <summary>
        ''' The first-run init, while the service is not initialized: Move has already moved the machine or computer in
        ''' FrmInitSelectSpace; Init signs the virtual disk in with the options dialog's choice, which
        ''' initializes the machine, and may open the sharing help.
        ''' </summary>
        Friend Sub FirstRunInit()
            If ServiceChannel.OnIsInitialized(String.Empty) Then Return
            Using SelectInit As New FrmSelectInitType
                If SelectInit.ShowDialog() <> DialogResult.OK OrElse SelectInit.SelectedInitType <> FrmSelectInitType.InitType.Init Then Return
                Using Options As New FrmSelectAppShortCutType
                    Options.ShowDialog()
                End Using
                If SelectInit.BrowserShareHelp Then Process.Start(My.Settings.ShareHelpUrl)
            End Using
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = CreateMainForm(Me.CommandLineArgs)
        End Sub

        ''' <summary>
        ''' None: FrmAppList; Setting (the shell extension's Options): the options dialog;
        ''' OpenWith file; AppFlowData.
        ''' </summary>
        Friend Shared Function CreateMainForm(ByVal Args As IList(Of String)) As Form
            Select Case If(Args.Count = 0, String.Empty, Args(0))
                Case "Setting" : Return New FrmSelectAppShortCutType
                Case "OpenWith" : Return New FrmOpenWith(Args(1))
                Case "AppFlowData" : Return New FrmAppFlowData
                Case Else : Return New FrmAppList
            End Select
        End Function

        ''' <summary>
        ''' Finished downloads come with Position = Length; UpdateStatus removes their rows.
        ''' </summary>
        Private Sub DownloadTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles DownloadTimer.Tick
            For Each Download As Channel.VirtualDiskDownload In ServiceChannel.OnGetVirtualDiskDownloads()
                DownloadCache.UpdateStatus(Download.Index, Download.AppName, Download.Position, Download.Length, Download.Speed)
            Next
        End Sub

        ''' <summary>
        ''' Sends the exception, then lets the application end as it does by default.
        ''' </summary>
        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs) Handles Me.UnhandledException
            Dim Client As New Web.CollectionExceptionSoapClient
            Client.Add(e.Exception.Message, e.Exception.ToString, SerializationHelper.Serialize(e.Exception))
            Client.Close()
        End Sub
    End Class
End Namespace
