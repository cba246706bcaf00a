' Installs, starts, removes and rolls back the "Quasavel Live" Windows service and its companion
' pieces. The service installers are added to Installers only when they are needed: in the
' constructor when the service cannot be found, or in the uninstall and rollback hooks. After
' install, LiveService.UpdateFile promotes any verified ".New" files and records the installed
' paths in the registry, and then the service is started. Install also writes an autostart entry
' for the UI script and a key that holds icon, file-list and culture values. Uninstall and
' rollback stop the service, kill the UI and service processes and unregister the shell extension
' through RegAsm. The shared Uninstalled flag stops OnBeforeUninstall from repeating teardown that
' rollback already did.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Reflection

''' <summary>
''' RunInstaller(True) lets installer tools such as InstallUtil find this class and create it for
''' install, uninstall and rollback.
''' </summary>
<RunInstaller(True)> _
 Public Class Installer
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' Must equal the ServiceName that LiveService sets in its constructor, or the
    ''' ServiceController lookups here address a different or missing service.
    ''' </summary>
    Private Const ServiceName As String = "Quasavel Live"
    ''' <summary>
    ''' Name of the value under the Run key that autostarts the UI script; install writes it and
    ''' every teardown path deletes it.
    ''' </summary>
    Private Const UIName As String = "Quasavel Live UI"

    ''' <summary>
    ''' Shared, so it lasts across hook calls on this class in one process. Rollback sets it and
    ''' OnBeforeUninstall then returns early, which keeps the teardown and the AddRange of service
    ''' installers from running twice.
    ''' </summary>
    Private Shared Uninstalled As Boolean
    Private Shared RegAsmPath As String
    Shared Sub New()
        ' Prefers the Framework64 folder under WINDIR when it exists, so 64-bit RegAsm is used on
        ' 64-bit Windows; otherwise it falls back to the 32-bit Framework folder.
        Dim Path As String = If(My.Computer.FileSystem.DirectoryExists(String.Format("{0}\Microsoft.NET\Framework64", Environment.GetEnvironmentVariable("WINDIR"))), String.Format("{0}\Microsoft.NET\Framework64\", Environment.GetEnvironmentVariable("WINDIR")), String.Format("{0}\Microsoft.NET\Framework\", Environment.GetEnvironmentVariable("WINDIR")))
        ' Every RegAsm.exe in any version subfolder is collected, and Max keeps the path that
        ' sorts last as a string. If none is found, Max over the empty string sequence yields
        ' Nothing.
        RegAsmPath = Directory.GetFiles(Path, "RegAsm.exe", SearchOption.AllDirectories).Max()
    End Sub

    Public Sub New()
        MyBase.New()

        Using Service As New ServiceController With {.ServiceName = ServiceName}
            ' Reading Status throws when no service with this name exists; the Catch below uses
            ' that as the "not yet installed" signal.
            Try
                ' An existing service that is still starting is asked to stop, so a reinstall does
                ' not race its startup; any failure to stop is ignored.
                If Service.Status = ServiceControllerStatus.StartPending Then
                    Try
                        Service.Stop()
                    Catch
                    End Try
                End If
            Catch
                ' Service installers are only registered here when the service is absent, so the
                ' base Install creates it as an automatic LocalSystem service that depends on WMI.
                Dim ServiceInstaller As New ServiceProcess.ServiceInstaller With {.ServiceName = ServiceName, .Description = GetServiceDescription(), .StartType = ServiceProcess.ServiceStartMode.Automatic, .ServicesDependedOn = {"Windows Management Instrumentation"}}
                Dim ProcessInstaller As New ServiceProcess.ServiceProcessInstaller With {.Account = ServiceProcess.ServiceAccount.LocalSystem, .Username = Nothing, .Password = Nothing}
                Installers.AddRange(New System.Configuration.Install.Installer() {ProcessInstaller, ServiceInstaller})
            End Try
        End Using
    End Sub

    Protected Overrides Sub OnAfterInstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.OnAfterInstall(savedState)

        ' The folder of this assembly is treated as the install directory by every hook.
        Dim ParentPath As String = My.Computer.FileSystem.GetParentPath(Assembly.GetAssembly(GetType(Installer)).Location)
        ' Runs before the service starts, so pending ".New" files are swapped in while nothing
        ' holds them, and the Files registry value is written for OnAfterUninstall.
        LiveService.UpdateFile(ParentPath, True)

        Using Service As New ServiceController With {.ServiceName = ServiceName}
            Try
                ' A start failure is ignored, so it does not fail the install.
                Service.Start()
            Catch
            End Try
        End Using

        If Environment.Is64BitOperatingSystem Then
            ' Opens the 64-bit registry view explicitly, so the entries reach the native hive
            ' whatever the bitness of the installing process.
            Dim LocalMachine64 As RegistryKey = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, RegistryView.Registry64)
            Using RunKey As RegistryKey = LocalMachine64.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
                RunKey.SetValue(UIName, String.Format("wscript.exe ""{0}\update.vbs"" ui ""{0}\""", ParentPath))
            End Using

            Try
                Using LiveKey As RegistryKey = LocalMachine64.CreateSubKey("Software\Quasavel\Live", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                    LiveKey.SetValue("OverlayIcon", String.Format("{0}\OverlayIcon.ico", ParentPath), RegistryValueKind.String)
                    LiveKey.SetValue("FileList", String.Format("{0}\FileList.ini", ParentPath), RegistryValueKind.String)

                    ' As on 32-bit systems below, an empty or absent Culture parameter clears it.
                    If String.IsNullOrEmpty(Context.Parameters("Culture")) Then
                        LiveKey.DeleteValue("Culture", False)
                    Else
                        ' Culture comes from the installer's command-line parameters, for example
                        ' /Culture=zh-TW.
                        LiveKey.SetValue("Culture", Context.Parameters("Culture"), RegistryValueKind.String)
                    End If
                End Using
            Catch
            End Try
            ' Returns here on 64-bit systems, after the Culture value above.
            Exit Sub
        End If

        ' On 32-bit systems the default LocalMachine view is already the native one.
        Using RunKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
            RunKey.SetValue(UIName, String.Format("wscript.exe ""{0}\update.vbs"" ui ""{0}\""", ParentPath))
        End Using

        Try
            Using LiveKey As RegistryKey = My.Computer.Registry.LocalMachine.CreateSubKey("Software\Quasavel\Live", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                LiveKey.SetValue("OverlayIcon", String.Format("{0}\OverlayIcon.ico", ParentPath), RegistryValueKind.String)
                LiveKey.SetValue("FileList", String.Format("{0}\FileList.ini", ParentPath), RegistryValueKind.String)

                If String.IsNullOrEmpty(Context.Parameters("Culture")) Then
                    LiveKey.DeleteValue("Culture", False)
                Else
                    LiveKey.SetValue("Culture", Context.Parameters("Culture"), RegistryValueKind.String)
                End If
            End Using
        Catch
        End Try
    End Sub

    Private Shared Sub CreateShortcut(ByVal LinkPath As String, ByVal TargetPath As String, ByVal Arguments As String, ByVal WorkingDirectory As String)
        ' The COM object is created late-bound from this CLSID and used as a WshShell.
        Dim Guid As New Guid("72C24DD5-D70A-438B-8A42-98424B88AFB8")
        Dim Shell As IWshRuntimeLibrary.WshShell = Activator.CreateInstance([Type].GetTypeFromCLSID(Guid))

        ' An existing link is deleted first, because CreateShortcut on an existing path loads that
        ' shortcut and Save would keep any property not set here.
        If My.Computer.FileSystem.FileExists(LinkPath) Then
            My.Computer.FileSystem.DeleteFile(LinkPath)
        End If

        Dim Link As IWshRuntimeLibrary.WshShortcut = CType(Shell.CreateShortcut(LinkPath), IWshRuntimeLibrary.WshShortcut)
        Link.TargetPath = TargetPath
        Link.Arguments = Arguments
        Link.WorkingDirectory = WorkingDirectory
        Link.Save()
    End Sub

    Declare Unicode Function SHSetLocalizedName Lib "shell32.dll" (ByVal pszPath As String, ByVal pszResModule As String, ByVal idsRes As Integer) As Boolean

    ''' <summary>
    ''' Stops the service and UI, unregisters the shell extension, empties the install folder,
    ''' then repeats the rest of the uninstall teardown and sets Uninstalled so OnBeforeUninstall
    ''' skips it.
    ''' </summary>
    Protected Overrides Sub OnBeforeRollback(ByVal savedState As System.Collections.IDictionary)
        MyBase.OnBeforeRollback(savedState)

        ' Service stop, process kills, Run value removal and unregistration share one Try, so an
        ' exception in an earlier step also skips the RegAsm call.
        Try
            Using Service As New ServiceController With {.ServiceName = ServiceName}
                Try
                    Service.Stop()
                    ' WaitForStatus has no timeout, so this blocks until the service reports
                    ' Stopped.
                    Service.WaitForStatus(ServiceControllerStatus.Stopped)
                Catch
                End Try
            End Using

            For Each UIProcess As Process In Process.GetProcessesByName("LordaRel")
                UIProcess.Kill()
            Next

            Using RunKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
                RunKey.DeleteValue(UIName, False)
            End Using

            ' The extension is unregistered, RegAsm waited for, while its file is still there.
            Process.Start(RegAsmPath, String.Format("/silent /nologo /unregister ""{0}\Shell Extension\Quasavel.Shell.Extension.dll"" /codebase", My.Computer.FileSystem.GetParentPath(Assembly.GetAssembly(GetType(Installer)).Location))).WaitForExit()
        Catch
        End Try

        Try
            Dim ParentPath As String = My.Computer.FileSystem.GetParentPath(Assembly.GetAssembly(GetType(Installer)).Location)

            ' Files are deleted first, each in its own Try, so a locked file such as this loaded
            ' assembly is skipped and the rest still go.
            For Each File As String In My.Computer.FileSystem.GetFiles(ParentPath, FileIO.SearchOption.SearchAllSubDirectories)
                Try
                    My.Computer.FileSystem.DeleteFile(File)
                Catch
                End Try
            Next

            ' Subfolders come from a recursive listing, so a nested folder that went with its
            ' parent makes its own delete throw, and that exception is swallowed.
            For Each Folder As String In My.Computer.FileSystem.GetDirectories(ParentPath, FileIO.SearchOption.SearchAllSubDirectories)
                Try
                    My.Computer.FileSystem.DeleteDirectory(Folder, FileIO.DeleteDirectoryOption.DeleteAllContents)
                Catch
                End Try
            Next
        Catch
        End Try

        Try
            ' Set before the steps that can fail, so OnBeforeUninstall is skipped even if this
            ' block stops early.
            Uninstalled = True

            Using Service As New ServiceController With {.ServiceName = ServiceName}
                Try
                    Service.Stop()
                    Service.WaitForStatus(ServiceControllerStatus.Stopped)
                Catch
                End Try
            End Using

            ' Same service installer setup as in the constructor, added here so the service can be
            ' removed on this path too.
            Dim ServiceInstaller As New ServiceProcess.ServiceInstaller With {.ServiceName = ServiceName, .Description = GetServiceDescription(), .StartType = ServiceProcess.ServiceStartMode.Automatic, .ServicesDependedOn = {"Windows Management Instrumentation"}}
            Dim ProcessInstaller As New ServiceProcess.ServiceProcessInstaller With {.Account = ServiceProcess.ServiceAccount.LocalSystem, .Username = Nothing, .Password = Nothing}
            Installers.AddRange(New System.Configuration.Install.Installer() {ProcessInstaller, ServiceInstaller})

            Try
                For Each UIProcess As Process In Process.GetProcessesByName("LordaRel")
                    UIProcess.Kill()
                Next

                Using RunKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
                    If RunKey IsNot Nothing Then RunKey.DeleteValue(UIName, False)
                End Using
            Catch
            End Try

            Try
                ' The service executable's process is killed in case stopping the service left it
                ' running.
                For Each LiveProcess As Process In Process.GetProcessesByName("QuasavelLive")
                    LiveProcess.Kill()
                Next
            Catch
            End Try
        Catch
        End Try
    End Sub

    Protected Overrides Sub OnBeforeUninstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.OnBeforeUninstall(savedState)

        ' A rollback in this process has already done this teardown.
        If Uninstalled Then Return

        Dim Path As String = My.Computer.FileSystem.GetParentPath(Assembly.GetAssembly(GetType(Installer)).Location)
        Uninstalled = True

        Using Service As New ServiceController With {.ServiceName = ServiceName}
            Try
                Service.Stop()
                Service.WaitForStatus(ServiceControllerStatus.Stopped)
            Catch
            End Try
        End Using

        ' The constructor added no service installers because the service exists, so they are
        ' added here for the base uninstall, which runs after this hook, to remove the service.
        Dim ServiceInstaller As New ServiceProcess.ServiceInstaller With {.ServiceName = ServiceName, .Description = GetServiceDescription(), .StartType = ServiceProcess.ServiceStartMode.Automatic, .ServicesDependedOn = {"Windows Management Instrumentation"}}
        Dim ProcessInstaller As New ServiceProcess.ServiceProcessInstaller With {.Account = ServiceProcess.ServiceAccount.LocalSystem, .Username = Nothing, .Password = Nothing}
        Installers.AddRange(New System.Configuration.Install.Installer() {ProcessInstaller, ServiceInstaller})

        Try
            For Each UIProcess As Process In Process.GetProcessesByName("LordaRel")
                UIProcess.Kill()
            Next

            Using RunKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
                If RunKey IsNot Nothing Then RunKey.DeleteValue(UIName, False)
            End Using

            ' Unlike the rollback path, this RegAsm process is not waited for, so it can still be
            ' running while the uninstall goes on.
            Process.Start(RegAsmPath, String.Format("/silent /nologo /unregister ""{0}\Shell Extension\Quasavel.Shell.Extension.dll"" /codebase", Path))
        Catch
        End Try

        ' Kept in its own Try, so a failure in the block above still lets the service process be
        ' killed.
        Try
            For Each LiveProcess As Process In Process.GetProcessesByName("QuasavelLive")
                LiveProcess.Kill()
            Next
        Catch
        End Try
    End Sub

    Protected Overrides Sub OnAfterUninstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.OnAfterUninstall(savedState)

        Try
            ' Uses the same registry view as OnAfterInstall. DeleteValue without False throws if
            ' the value is already gone, for example after OnBeforeUninstall removed it, and the
            ' Try absorbs that.
            If Environment.Is64BitOperatingSystem Then
                Dim LocalMachine64 As RegistryKey = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, RegistryView.Registry64)
                Using RunKey As RegistryKey = LocalMachine64.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
                    RunKey.DeleteValue(UIName)
                End Using
            Else
                Using RunKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
                    RunKey.DeleteValue(UIName)
                End Using
            End If
        Catch
        End Try

        Try
            ' Reads the default registry view, as UpdateFile writes it, and falls back to an empty
            ' array when the value is absent. If the key itself is missing, the read yields
            ' Nothing and the outer Try ends the step with nothing deleted.
            Dim Files As String() = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Quasavel\Live", "Files", New String() {}), String())

            For Each File As String In Files
                Try
                    If My.Computer.FileSystem.FileExists(File) Then My.Computer.FileSystem.DeleteFile(File)
                    If My.Computer.FileSystem.FileExists(String.Format("{0}.New", File)) Then My.Computer.FileSystem.DeleteFile(String.Format("{0}.New", File))

                    Dim Folder As String = My.Computer.FileSystem.GetParentPath(File)
                    ' Only the file's own folder is removed, and only once no file is left
                    ' anywhere beneath it; for C:\App\a\x.dll that is C:\App\a, never C:\App.
                    If My.Computer.FileSystem.GetFiles(Folder, FileIO.SearchOption.SearchAllSubDirectories, "*").Count = 0 Then My.Computer.FileSystem.DeleteDirectory(Folder, FileIO.DeleteDirectoryOption.DeleteAllContents)
                Catch
                End Try
            Next
        Catch
        End Try
    End Sub

    Private Shared Function GetServiceDescription() As String
        Dim Description As String = "Provide BrasaVik."
        Dim Descriptions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Descriptions("zh-tw") = "提供 Quasavel Live 服務。"

        Dim LocalizedDescription As String = String.Empty
        ' The match is on the exact UI culture name, ignoring case: "zh-TW" finds the entry, while
        ' "zh-HK" or "en-US" get the default description.
        If Descriptions.TryGetValue(Threading.Thread.CurrentThread.CurrentUICulture.Name, LocalizedDescription) Then Return LocalizedDescription

        Return Description
    End Function
End Class
