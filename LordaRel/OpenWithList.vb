' Builds, for one file extension, the list of applications that can open it by reading the Windows
' registry, and can make one of them the current user's default. GetOpenWithList runs
' OpenWithListView over the default registry view and, in a 64-bit process, also over the 32-bit
' view, then merges the results by friendly name. Each view resolves progids and application keys
' through GetAppFromShell, which parses each verb's command line into a Command. The private
' constructor records the progids that DefaultApp and DefaultProgid match against the sorted
' AppForExt, and App.SetDefault writes an association back under HKCU.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Quasavel.Win32
Imports Quasavel.Win32.Shlwapi
Imports Quasavel.Win32.Shell32
Imports Quasavel.Win32.User32
Imports System.Threading
Imports Quasavel
Imports Microsoft.Win32
Imports System.Text
Imports System.Runtime.InteropServices

Public Class OpenWithList

#Region "ApplicationList"

    ''' <summary>
    ''' Holds what ReadFromExplorerFileExts reads from the current user's Explorer FileExts key for
    ''' one extension: the OpenWithList names in MRU order, the OpenWithProgids value names, and the
    ''' Progid value of UserChoice.
    ''' </summary>
    Private Class ExplorerFileExts
        Public Sub New(openWithList As List(Of String), openWithProgids() As String, userChoice As String)
            Me.OpenWithList = openWithList
            Me.OpenWithProgids = openWithProgids
            Me.UserChoice = userChoice
        End Sub

        Public Property OpenWithList As List(Of String)
        Public Property OpenWithProgids As String()
        Public Property UserChoice As String
    End Class

    ''' <summary>
    ''' Collects the applications for one extension from one registry view and splits them into
    ''' AppForExt, the apps tied to the extension, and OtherApps, the launchable HKCR\Applications
    ''' entries whose name did not reach AppForExt. All the work happens in the constructor;
    ''' afterwards the instance is only read.
    ''' </summary>
    Private Class OpenWithListView
        ''' <summary>
        ''' Verb names that GetAppFromShell tries in this order when a key has several shell verbs;
        ''' the first one present wins, before the shell key's own default verb list is consulted.
        ''' </summary>
        Private Shared ReadOnly NeedActions() As String = {"open", "play", "edit", "read", "preview"}

        ''' <summary>
        ''' Every base key this instance opens goes through OpenBaseKey with this view, so one
        ''' instance never mixes the 32-bit and default registry views.
        ''' </summary>
        Private ReadOnly _ViewType As RegistryView

        Private Function OpenBaseKey(rHive As RegistryHive) As RegistryKey
            Return RegistryKey.OpenBaseKey(rHive, _ViewType)
        End Function

        ''' <summary>
        ''' GetFromClassesRoot must run before the source array below is built, because it fills the
        ''' ByRef variables that array reads. Its own return value is not merged into AppForExt; it
        ''' only feeds OtherApps.
        ''' </summary>
        Public Sub New(Ext As String, ViewType As RegistryView, WithUnknownApp As Boolean)
            _ViewType = ViewType

            Dim ExtProgId As String = Nothing
            Dim ExtOpenWithList() As String = Nothing
            Dim ExtOpenWithProgids() As String = Nothing
            Dim PerceivedType As String = Nothing
            Dim AppsSupportExtension() As String = Nothing

            Dim FromCurrentUser As ExplorerFileExts = GetFromCurrentUser(Ext)
            Dim FromClassesRoot As App() = GetFromClassesRoot(Ext, ExtProgId, ExtOpenWithList, ExtOpenWithProgids, PerceivedType,
                                                              AppsSupportExtension)

            ' Keyed by friendly name, ignoring case. Sources are read in the order listed, so the
            ' earliest source owns the entry for a name and later apps with that name only add
            ' their ProgIds, overwriting a progid of the same name. If the extension's default
            ' progid and an HKLM registered application both resolve to 'Editor', the App from the
            ' default progid keeps its command and gains the other's progid.
            Dim Dic As New Dictionary(Of String, App)(StringComparer.OrdinalIgnoreCase)
            For Each AppList As App() In {
                ExePathFromExeFileName(ExtOpenWithList).ToArray,
                ExePathFromProgidList(If(Not String.IsNullOrWhiteSpace(ExtProgId), {ExtProgId}, New String() {})).ToArray,
                ExePathFromProgidList(ExtOpenWithProgids).ToArray,
                ExePathFromExeFileName(AppsSupportExtension).ToArray,
                If(String.IsNullOrWhiteSpace(PerceivedType), New App() {}, ExePathFromPerceivedType(PerceivedType)),
                GetFromLocalMachine(Ext),
                ExePathFromExeFileName(FromCurrentUser.OpenWithList).ToArray,
                ExePathFromProgidList(FromCurrentUser.OpenWithProgids).ToArray}
                For Each App As App In AppList
                    ' Unless WithUnknownApp is set, apps with neither a command nor DDE data are
                    ' dropped; GetAppFromShell builds those when no executable file was found.
                    ' Such apps report an empty friendly name, so with WithUnknownApp set they all
                    ' collapse into one entry under the empty key, which gathers all their
                    ' progids.
                    If App IsNot Nothing AndAlso
                        (WithUnknownApp OrElse App.Command IsNot Nothing OrElse App.DDE IsNot Nothing) Then
                        Dim ExistingApp As App = Nothing
                        If Dic.TryGetValue(App.FriendlyAppName, ExistingApp) Then
                            For Each Item As KeyValuePair(Of String, App.ProgId) In App.ProgIds
                                ExistingApp.ProgIds(Item.Key) = Item.Value
                            Next
                        Else
                            Dic(App.FriendlyAppName) = App
                        End If
                    End If
                Next
            Next

            ' ClearApp then removes entries that launch the same command with the same DDE data.
            ' OtherApps keeps only launchable entries whose name is not a key of Dic, so within
            ' one view the two arrays never share a friendly name.
            _AppForExt = ClearApp(Dic.Values).ToArray
            _OtherApps = ClearApp(FromClassesRoot.Where(Function(App) App IsNot Nothing AndAlso
                                                            (App.Command IsNot Nothing OrElse App.DDE IsNot Nothing) AndAlso
                                                            Not Dic.ContainsKey(App.FriendlyAppName))).ToArray
        End Sub

        ''' <summary>
        ''' Deduplicates by launch behaviour rather than by name: the key joins executable path,
        ''' arguments and the four DDE fields with '|'. An app running C:\a.exe with arguments %1
        ''' and no DDE keys as 'C:\a.exe|%1||||'. When two apps share a key, the later one replaces
        ''' the earlier only if the earlier has no registry-given friendly name, so a registered
        ''' name beats one taken from the file description or file name.
        ''' </summary>
        Private Shared Function ClearApp(Apps As IEnumerable(Of App)) As IEnumerable(Of App)
            Dim Dic As New Dictionary(Of String, App)(StringComparer.OrdinalIgnoreCase)
            For Each App As App In Apps
                Dim ExistingApp As App = Nothing
                Dim Key As String = String.Format("{0}|{1}",
                                                  If(App.Command Is Nothing, "|",
                                                     String.Format("{0}|{1}", App.Command.ExecutablePath, App.Command.Command)),
                                                  If(App.DDE Is Nothing, "|||", String.Format("{0}|{1}|{2}|{3}",
                                                                                              App.DDE.Command, App.DDE.Application, App.DDE.Topic, App.DDE.Ifexec)))
                If Not Dic.TryGetValue(Key, ExistingApp) OrElse Not ExistingApp.HasFriendlyName Then
                    Dic(Key) = App
                End If
            Next
            Return Dic.Values
        End Function

        ''' <summary>
        ''' These Registry helpers return Nothing, an empty array or False for a Nothing key, so a
        ''' chain of lookups through keys that may be missing needs no check at each step.
        ''' </summary>
        Private Shared Function RegistryOpenSubKey(rk As RegistryKey, path As String) As RegistryKey
            If rk Is Nothing Then
                Return Nothing
            End If
            Return rk.OpenSubKey(path)
        End Function

        Private Shared Function RegistryEnumSubKeyNames(rk As RegistryKey) As String()
            If rk Is Nothing Then
                Return {}
            End If
            Return rk.GetSubKeyNames
        End Function

        Private Shared Function RegistryEnumValueNames(rk As RegistryKey) As String()
            If rk Is Nothing Then
                Return {}
            End If
            Return rk.GetValueNames
        End Function

        ''' <summary>
        ''' Tests only whether a value with that name exists; its data is ignored, which is all the
        ''' NoOpenWith and SupportedTypes checks need.
        ''' </summary>
        Private Shared Function RegistryContainsValue(rk As RegistryKey, name As String, comparer As IEqualityComparer(Of String)) As Boolean
            If rk Is Nothing Then
                Return False
            End If
            Return rk.GetValueNames.Contains(name, comparer)
        End Function

        ''' <summary>
        ''' MRUList holds one letter per entry, each naming a value in the same key, and the letters
        ''' give the order: MRUList 'ca' yields the data of value c, then of value a. The Using
        ''' disposes the key passed in, so the caller must not use it afterwards.
        ''' </summary>
        Private Shared Function RegistryEnumMRU(rk As RegistryKey) As List(Of String)
            Dim Entries As New List(Of String)
            Using rk
                Dim MRUList As String = rk.GetValue(Of String)("MRUList")
                If Not String.IsNullOrWhiteSpace(MRUList) Then
                    For i As Integer = 0 To MRUList.Length - 1
                        Entries.Add(rk.GetValue(Of String)(MRUList.Substring(i, 1)))
                    Next
                End If
            End Using
            Return Entries
        End Function

        ''' <summary>
        ''' Set once by the constructor and only read through the properties below.
        ''' </summary>
        Private ReadOnly _AppForExt As App()
        Private ReadOnly _OtherApps As App()

        Public ReadOnly Property AppForExt As App()
            Get
                Return _AppForExt
            End Get
        End Property

        Public ReadOnly Property OtherApps As App()
            Get
                Return _OtherApps
            End Get
        End Property

        ''' <summary>
        ''' Returns its main findings through the ByRef parameters: the extension's default progid,
        ''' its OpenWithList subkey names, its OpenWithProgids value names, its PerceivedType, and
        ''' the HKCR\Applications names whose SupportedTypes list the extension. The return value is
        ''' something else: every HKCR\Applications entry that resolves to an app and has no
        ''' NoOpenWith value, whether or not it supports the extension.
        ''' </summary>
        Private Function GetFromClassesRoot(ext As String, ByRef ExtProgId As String, ByRef ExtOpenWithList() As String,
                                            ByRef ExtOpenWithProgids() As String, ByRef PerceivedType As String,
                                            ByRef AppsSupportExtension() As String) As App()
            Using hkcr As RegistryKey = OpenBaseKey(RegistryHive.ClassesRoot)
                ' First try to get extension's ProgId
                Using rkExt As RegistryKey = RegistryOpenSubKey(hkcr, ext)
                    ExtProgId = rkExt.GetValue(Of String)(Nothing)
                    PerceivedType = rkExt.GetValue(Of String)("PerceivedType")
                    Using rkOpenWithList As RegistryKey = RegistryOpenSubKey(rkExt, "OpenWithList")
                        ExtOpenWithList = RegistryEnumSubKeyNames(rkOpenWithList)
                    End Using
                    Using rkOpenWithProgids As RegistryKey = RegistryOpenSubKey(rkExt, "OpenWithProgids")
                        ExtOpenWithProgids = RegistryEnumValueNames(rkOpenWithProgids)
                    End Using
                End Using

                ' Then try perceived type
                If Not String.IsNullOrWhiteSpace(PerceivedType) Then
                    Using SystemFileAssociations As RegistryKey = RegistryOpenSubKey(hkcr, "SystemFileAssociations")
                        Using rkPerceivedType As RegistryKey = RegistryOpenSubKey(SystemFileAssociations, PerceivedType)
                            Using rkOpenWithList As RegistryKey = RegistryOpenSubKey(rkPerceivedType, "OpenWithList")
                                ' Names from the perceived type's OpenWithList come first; Union
                                ' drops repeats using the default comparer, which compares names
                                ' case-sensitively.
                                ExtOpenWithList = RegistryEnumSubKeyNames(rkOpenWithList).
                                    Union(ExtOpenWithList).ToArray
                            End Using
                        End Using
                    End Using
                End If

                ' Then try applications which support custom type
                Using hkcrApplications As RegistryKey = RegistryOpenSubKey(hkcr, "Applications")
                    Dim ListAppsSupportExtension As New List(Of String)
                    Dim ListAppFromCustomSupport As New List(Of App)
                    ' Each application key is checked for two separate things: whether
                    ' SupportedTypes lists the extension, and whether it yields a usable app at
                    ' all, which OtherApps needs.
                    For Each ApplicationFileName As String In RegistryEnumSubKeyNames(hkcrApplications)
                        Using rkFromCustomSupport As RegistryKey = RegistryOpenSubKey(hkcrApplications, ApplicationFileName)
                            Using RegSupportedTypes As RegistryKey = RegistryOpenSubKey(rkFromCustomSupport, "SupportedTypes")
                                If RegistryContainsValue(RegSupportedTypes, ext, StringComparer.OrdinalIgnoreCase) Then
                                    ListAppsSupportExtension.Add(ApplicationFileName)
                                End If
                            End Using

                            Dim bCustomFromAppHasNoOpenWithExtension As Boolean

                            ' NoOpenWith flag should be respected here
                            If RegistryContainsValue(rkFromCustomSupport, "NoOpenWith", StringComparer.OrdinalIgnoreCase) Then
                                bCustomFromAppHasNoOpenWithExtension = True
                            Else
                                bCustomFromAppHasNoOpenWithExtension = False
                            End If

                            ' The progid stored for such an app is 'Applications\<name>', the same
                            ' form SetDefault builds and recognises by its 13-character prefix.
                            Dim ApplicationFromCustom As App = GetAppFromShell(rkFromCustomSupport, String.Format("Applications\{0}",
                                                                                                                  ApplicationFileName))
                            If ApplicationFromCustom IsNot Nothing AndAlso Not bCustomFromAppHasNoOpenWithExtension Then
                                ListAppFromCustomSupport.Add(ApplicationFromCustom)
                            End If
                        End Using
                    Next
                    AppsSupportExtension = ListAppsSupportExtension.ToArray
                    Return ListAppFromCustomSupport.ToArray
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Turns one registry key with a shell subkey into a single App. Each verb with a non-blank
        ''' command line becomes a candidate: when its executable is found, it carries a friendly
        ''' name, company, Command and DDE data; otherwise it carries only its ProgId. One candidate
        ''' is then chosen by verb name. ProgId is stored as given, so callers pass the key's path
        ''' under HKCR, such as 'Applications\name', or a perceived type.
        ''' </summary>
        Private Shared Function GetAppFromShell(rkApp As RegistryKey, ProgId As String) As App
            Dim ChosenApp As App = Nothing
            ' The key's default value serves as the ProgId description only for verbs whose
            ' executable cannot be found; found ones use GetTypeName.
            Dim FriendlyTypeName As String = rkApp.GetValue(Of String)(Nothing)
            Dim AppDefaultIcon As Helper.ResourcePath = Nothing
            ' The icon is parsed once and shared by the App of every verb.
            Using rkDefaultIcon As RegistryKey = RegistryOpenSubKey(rkApp, "DefaultIcon")
                If rkDefaultIcon IsNot Nothing Then
                    AppDefaultIcon = Helper.ResourcePath.Parse(CStr(rkDefaultIcon.GetValue(Nothing)))
                End If
            End Using
            Using rkShell As RegistryKey = RegistryOpenSubKey(rkApp, "shell")
                Dim AppVerbs() As String = RegistryEnumSubKeyNames(rkShell)

                Dim AppFromShell As New Dictionary(Of String, App)(StringComparer.OrdinalIgnoreCase)
                For Each AppVerb As String In AppVerbs
                    Using rkVerb As RegistryKey = RegistryOpenSubKey(rkShell, AppVerb)
                        Using rkverbCommand As RegistryKey = RegistryOpenSubKey(rkVerb, "command")
                            Dim AppFileVersionInfo As FileVersionInfo = Nothing
                            If rkverbCommand IsNot Nothing Then
                                Dim Command As OpenWithList.Command = ParseExecutablePathFromCommandLine(rkverbCommand.GetValue(Of String)(Nothing))
                                If Command IsNot Nothing Then
                                    Dim DDEExec As DDEExec = Nothing
                                    Using rkverbDDE As RegistryKey = RegistryOpenSubKey(rkVerb, "ddeexec")
                                        ' DDE data is read only for verbs that also have a
                                        ' command: the message is the ddeexec default value, and
                                        ' Application, ifexec and Topic come from subkeys of those
                                        ' names.
                                        If rkverbDDE IsNot Nothing Then
                                            Dim Application As String, ifexec As String, Topic As String
                                            Using rkApplication As RegistryKey = RegistryOpenSubKey(rkverbDDE, "Application")
                                                Application = rkApplication.GetValue(Of String)(String.Empty)
                                            End Using
                                            Using rkifexec As RegistryKey = RegistryOpenSubKey(rkverbDDE, "ifexec")
                                                ifexec = rkifexec.GetValue(Of String)(String.Empty)
                                            End Using
                                            Using rkTopic As RegistryKey = RegistryOpenSubKey(rkverbDDE, "Topic")
                                                Topic = rkTopic.GetValue(Of String)(String.Empty)
                                            End Using
                                            DDEExec = New DDEExec(rkverbDDE.GetValue(Of String)(Nothing), Application, Topic, ifexec)
                                        End If
                                    End Using

                                    ' The executable is looked for in three steps: the expanded
                                    ' path itself; then that path with each PATHEXT suffix
                                    ' appended, so 'notepad' can match 'notepad.EXE' when PATHEXT
                                    ' lists .EXE; then the folders in Command.Paths. A relative
                                    ' path is checked against the process's current directory, as
                                    ' File.Exists does. Only a found file gets version info and a
                                    ' name.
                                    Dim FileExists As Boolean = False
                                    Dim ExePath As String = Command.ExecutablePath
                                    ' Set only for commands run through a rundll32 path containing
                                    ' SysWow64; '%ProgramFiles%\X\y.dll' becomes
                                    ' '%ProgramFiles(x86)%\X\y.dll' before expansion.
                                    If Command.WOW64 Then
                                        ExePath = ExePath.Replace("ProgramFiles", "ProgramFiles(x86)")
                                    End If
                                    If File.Exists(Environment.ExpandEnvironmentVariables(ExePath)) Then
                                        ExePath = Environment.ExpandEnvironmentVariables(ExePath)
                                        FileExists = True
                                    Else
                                        For Each Suffix As String In Environment.GetEnvironmentVariable("PATHEXT").Split(";"c)
                                            If File.Exists(Environment.ExpandEnvironmentVariables(ExePath) & Suffix) Then
                                                ExePath = Environment.ExpandEnvironmentVariables(ExePath) & Suffix
                                                FileExists = True
                                                Exit For
                                            End If
                                        Next
                                        If Not FileExists Then
                                            For Each Path As String In Command.Paths
                                                If File.Exists(Path) Then
                                                    ExePath = Path
                                                    FileExists = True
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                    If FileExists Then
                                        AppFileVersionInfo = FileVersionInfo.GetVersionInfo(ExePath)
                                        ' Name order: the verb's FriendlyAppName value; else the
                                        ' shell's friendly name for the key's last path part,
                                        ' looked up as an executable name; else the file's
                                        ' description; else the file name of the command's
                                        ' executable. HasFriendlyName is True only for the first
                                        ' two sources, which ClearApp relies on.
                                        Dim VerbFriendlyAppName As String = rkVerb.GetValue("FriendlyAppName")
                                        If String.IsNullOrWhiteSpace(VerbFriendlyAppName) Then
                                            Dim Len As Integer
                                            ' AssocQueryString runs twice: first with no buffer,
                                            ' so it only reports the required length in
                                            ' characters, then with a StringBuilder of that size.
                                            ' rkApp.Name is the full key path, so GetFileName
                                            ' keeps its last part, such as 'app.exe' for an
                                            ' Applications key.
                                            AssocQueryString(AssocF.Open_ByExeName,
                                                             AssocStr.FriendlyAppName,
                                                             IO.Path.GetFileName(rkApp.Name),
                                                             Nothing,
                                                             Nothing,
                                                             Len)
                                            If Len <> 0 Then
                                                Dim pszOut As New StringBuilder(Len)
                                                AssocQueryString(AssocF.Open_ByExeName,
                                                                 AssocStr.FriendlyAppName,
                                                                 IO.Path.GetFileName(rkApp.Name),
                                                                 Nothing,
                                                                 pszOut,
                                                                 Len)
                                                VerbFriendlyAppName = pszOut.ToString
                                            End If
                                        End If

                                        ' AppFromShell is keyed by verb name, ignoring case, so
                                        ' each verb gives at most one candidate.
                                        AppFromShell(AppVerb) = New App(
                                            New App.ProgId(ProgId, AppVerb, GetTypeName(rkApp)),
                                            If(String.IsNullOrWhiteSpace(VerbFriendlyAppName),
                                               If(AppFileVersionInfo Is Nothing OrElse String.IsNullOrWhiteSpace(AppFileVersionInfo.FileDescription),
                                                  If(String.IsNullOrWhiteSpace(Command.ExecutablePath), String.Empty, Path.GetFileName(Command.ExecutablePath)),
                                                  AppFileVersionInfo.FileDescription),
                                               VerbFriendlyAppName),
                                            If(AppFileVersionInfo Is Nothing, String.Empty, AppFileVersionInfo.CompanyName),
                                            Command, DDEExec, AppDefaultIcon, Not String.IsNullOrWhiteSpace(VerbFriendlyAppName))
                                    Else
                                        AppFromShell(AppVerb) = New App(New App.ProgId(ProgId, AppVerb, FriendlyTypeName),
                                                                        Nothing, Nothing, Nothing, Nothing, False)
                                    End If
                                End If
                            End If
                        End Using
                    End Using

                Next

                ' Choosing the candidate: the first of open, play, edit, read and preview that
                ' exists; then the shell key's default value read as a comma-separated verb list,
                ' so 'print,open' tries print first; then whatever the dictionary yields first.
                ' Candidates without a found executable can be chosen as well.
                For Each MustAction As String In NeedActions
                    ' TryGetValue leaves ChosenApp Nothing on a miss, so the later fallbacks can
                    ' test for Nothing.
                    If AppFromShell.TryGetValue(MustAction, ChosenApp) Then
                        Exit For
                    End If
                Next

                If ChosenApp Is Nothing Then
                    Dim VerbDefault As String = rkShell.GetValue(Of String)(Nothing)
                    If Not String.IsNullOrWhiteSpace(VerbDefault) Then
                        For Each Verb As String In VerbDefault.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                            If AppFromShell.TryGetValue(Verb, ChosenApp) Then
                                Exit For
                            End If
                        Next
                    End If
                End If

                If ChosenApp Is Nothing Then
                    ChosenApp = AppFromShell.Values.FirstOrDefault
                End If
            End Using
            Return ChosenApp
        End Function

        ''' <summary>
        ''' Each value under HKLM\SOFTWARE\RegisteredApplications maps an application name to a
        ''' capabilities key path relative to HKLM. That key's FileAssociations value named after
        ''' the extension gives a progid, which is resolved through HKCR in the same view.
        ''' Applications with no entry for the extension, or whose progid resolves to nothing, are
        ''' left out.
        ''' </summary>
        Private Function ReadFromRegisteredApplications(ext As String, hklm As RegistryKey) As List(Of App)
            Dim Result As New List(Of App)
            Using SOFTWARE_RegisteredApplications As RegistryKey = hklm.OpenSubKey("SOFTWARE\RegisteredApplications")
                For Each RegisteredAppName As String In RegistryEnumValueNames(SOFTWARE_RegisteredApplications)
                    Dim AppRegPath As String = SOFTWARE_RegisteredApplications.GetValue(Of String)(RegisteredAppName)
                    Dim Progid As String = ExtensionGetFileAssociation(ext, hklm, AppRegPath)
                    If Not String.IsNullOrWhiteSpace(Progid) Then
                        Using hkcr As RegistryKey = OpenBaseKey(RegistryHive.ClassesRoot)
                            Dim App As App = GetExecutablePathFromProgid(Progid, hkcr)
                            If App IsNot Nothing Then
                                Result.Add(App)
                            End If
                        End Using
                    End If
                Next
            End Using
            Return Result
        End Function

        Private Shared Function ExtensionGetFileAssociation(ext As String, hklm As RegistryKey, regPath As String) As String
            Using rkContent As RegistryKey = RegistryOpenSubKey(hklm, regPath)
                Using rkFileAssociations As RegistryKey = RegistryOpenSubKey(rkContent, "FileAssociations")
                    Return rkFileAssociations.GetValue(Of String)(ext)
                End Using
            End Using
        End Function

        Private Function GetFromLocalMachine(ext As String) As App()
            Using HKEY_LOCAL_MACHINE As RegistryKey = OpenBaseKey(RegistryHive.LocalMachine)
                Return ReadFromRegisteredApplications(ext, HKEY_LOCAL_MACHINE).ToArray
            End Using
        End Function

        Private Function GetFromCurrentUser(ext As String) As ExplorerFileExts
            Using HKEY_CURRENT_USER As RegistryKey = OpenBaseKey(RegistryHive.CurrentUser)
                Return ReadFromExplorerFileExts(ext, HKEY_CURRENT_USER)
            End Using
        End Function

        ''' <summary>
        ''' Resolves names under HKCR\Applications, such as OpenWithList entries, opening HKCR
        ''' afresh for each name. Names that give no App are left out, so the result can be shorter
        ''' than the input.
        ''' </summary>
        Private Function ExePathFromExeFileName(exeFileNameList As IEnumerable(Of String)) As IEnumerable(Of App)
            Dim Result As New List(Of App)
            For Each exeFileName As String In exeFileNameList
                Dim App As App = Nothing

                Using hkcr As RegistryKey = OpenBaseKey(RegistryHive.ClassesRoot)
                    Using rkApplications As RegistryKey = RegistryOpenSubKey(hkcr, "Applications")
                        Using rkApplication As RegistryKey = RegistryOpenSubKey(rkApplications, exeFileName)
                            App = GetExecutablePathFromRegistryKey(rkApplication, String.Format("Applications\{0}", exeFileName))
                        End Using
                    End Using
                End Using

                If App IsNot Nothing Then
                    Result.Add(App)
                End If
            Next
            Return Result
        End Function

        ''' <summary>
        ''' The perceived type doubles as the App's progid name, which is why DefaultProgid and
        ''' DefaultApp can fall back to matching _PerceivedType against ProgIds.
        ''' </summary>
        Private Function ExePathFromPerceivedType(PerceivedType As String) As App()
            Using hkcr As RegistryKey = OpenBaseKey(RegistryHive.ClassesRoot)
                Using rkSystemFileAssociations As RegistryKey = RegistryOpenSubKey(hkcr, "SystemFileAssociations")
                    Using rkPerceivedType As RegistryKey = RegistryOpenSubKey(rkSystemFileAssociations, PerceivedType)
                        Dim App As App = GetAppFromShell(rkPerceivedType, PerceivedType)
                        If App IsNot Nothing Then
                            Return New App() {App}
                        Else
                            Return {}
                        End If
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Gives one entry per progid, Nothing for those that do not resolve; the constructor's
        ''' loop skips the Nothing entries.
        ''' </summary>
        Private Function ExePathFromProgidList(progidList As IEnumerable(Of String)) As IEnumerable(Of App)
            Using hkcr As RegistryKey = OpenBaseKey(RegistryHive.ClassesRoot)
                Return progidList.Select(Function(ProgId) GetExecutablePathFromProgid(ProgId, hkcr))
            End Using
        End Function

        ''' <summary>
        ''' FriendlyTypeName is parsed with Helper.ResourcePath.Parse and, when that gives a result,
        ''' replaced by the string it extracts. If the outcome is empty, the key's default value is
        ''' used instead.
        ''' </summary>
        Private Shared Function GetTypeName(hkApp As RegistryKey) As String
            Dim TypeName As String = Nothing

            TypeName = hkApp.GetValue(Of String)("FriendlyTypeName")

            If Not String.IsNullOrEmpty(TypeName) Then
                Dim Resource As Helper.ResourcePath = Helper.ResourcePath.Parse(TypeName)
                If Resource IsNot Nothing Then
                    TypeName = Resource.ExtractString()
                End If
            End If

            If String.IsNullOrEmpty(TypeName) Then
                TypeName = hkApp.GetValue(Of String)(Nothing)
            End If

            Return TypeName
        End Function

        ''' <summary>
        ''' A blank command line gives Nothing, which makes GetAppFromShell skip that verb entirely.
        ''' </summary>
        Private Shared Function ParseExecutablePathFromCommandLine(cmdline As String) As Command
            If String.IsNullOrWhiteSpace(cmdline) Then
                Return Nothing
            Else
                Return New Command(cmdline.Trim)
            End If
        End Function

        Private Shared Function GetExecutablePathFromRegistryKey(rk As RegistryKey, ProgId As String) As App
            Return GetAppFromShell(rk, ProgId)
        End Function

        ''' <summary>
        ''' When CurVer names a different progid that exists, the app is taken from that progid
        ''' first, recursively; only if that gives nothing is the original progid's own shell key
        ''' used. A CurVer equal to the progid itself, ignoring case, is not followed.
        ''' </summary>
        Private Shared Function GetExecutablePathFromProgid(progid As String, hkcr As RegistryKey) As App
            Using rkprogid As RegistryKey = RegistryOpenSubKey(hkcr, progid)
                Using rkprogidcurver As RegistryKey = RegistryOpenSubKey(rkprogid, "CurVer")
                    ' Follow the version chain (if any)
                    ' for example VSFlexGrid.Grid.6 -> VSFlexGrid.Grid
                    Dim CurVerProgid As String = rkprogidcurver.GetValue(Of String)(Nothing)
                    Dim App As App = Nothing
                    If CurVerProgid IsNot Nothing AndAlso
                        Not progid.EqualsOrdinalIgnoreCase(CurVerProgid) Then
                        Using rkCurVer As RegistryKey = RegistryOpenSubKey(hkcr, CurVerProgid)
                            If rkCurVer IsNot Nothing Then
                                ' At current version
                                App = GetExecutablePathFromProgid(CurVerProgid, hkcr)
                            End If
                        End Using
                    End If

                    If App Is Nothing Then
                        App = GetExecutablePathFromRegistryKey(rkprogid, progid)
                    End If

                    Return App
                End Using
            End Using
        End Function

        ''' <summary>
        ''' OpenWithList is read in MRU order through RegistryEnumMRU, while for OpenWithProgids
        ''' only the value names count and their data is ignored.
        ''' </summary>
        Private Shared Function ReadFromExplorerFileExts(ext As String, hkcu As RegistryKey) As ExplorerFileExts
            Dim openwithList As List(Of String) = Nothing
            Dim openwithProgids() As String = Nothing
            Dim userChoiceProgid As String = Nothing

            Using KeyExplorerFileExts As RegistryKey = RegistryOpenSubKey(hkcu, "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts")

                Using rkext As RegistryKey = RegistryOpenSubKey(KeyExplorerFileExts, ext)

                    Using rkextowl As RegistryKey = RegistryOpenSubKey(rkext, "OpenWithList")
                        openwithList = RegistryEnumMRU(rkextowl)
                    End Using

                    Using rkextowps As RegistryKey = RegistryOpenSubKey(rkext, "OpenWithProgids")
                        openwithProgids = RegistryEnumValueNames(rkextowps)
                    End Using

                    Using rkext_UserChoice As RegistryKey = RegistryOpenSubKey(rkext, "UserChoice")
                        userChoiceProgid = rkext_UserChoice.GetValue(Of String)("Progid")
                    End Using
                End Using
            End Using

            Return New ExplorerFileExts(openwithList, openwithProgids, userChoiceProgid)
        End Function

    End Class

#End Region

    ''' <summary>
    ''' In a 64-bit process a second view over the 32-bit registry is built and merged name by name
    ''' into the default view's results. A 32-bit app replaces a same-named app only when that one
    ''' has no DDE or blank arguments; names found only in the 32-bit view are not added. So a
    ''' default-view 'Editor' without DDE gives way to a 32-bit 'Editor'. In a 32-bit process the
    ''' single view's arrays are used as they are.
    ''' </summary>
    Public Shared Function GetOpenWithList(Ext As String, Optional WithUnknownApp As Boolean = False) As OpenWithList
        Dim CurrentOpenWithListView As New OpenWithListView(Ext, RegistryView.Default, WithUnknownApp)
        Dim RegistryView32OpenWithListView As OpenWithListView = Nothing
        If Environment.Is64BitProcess Then
            RegistryView32OpenWithListView = New OpenWithListView(Ext, RegistryView.Registry32, WithUnknownApp)

            ' ToDictionary meets no duplicate names here, because the view's AppForExt came from a
            ' dictionary keyed by the same case-insensitive name.
            Dim AppForExt As Dictionary(Of String, App) =
                CurrentOpenWithListView.AppForExt.ToDictionary(Function(App) App.FriendlyAppName, StringComparer.OrdinalIgnoreCase)
            For Each App As App In RegistryView32OpenWithListView.AppForExt
                Dim ExistingApp As App = Nothing
                If AppForExt.TryGetValue(App.FriendlyAppName, ExistingApp) AndAlso
                    (ExistingApp.DDE Is Nothing OrElse
                    String.IsNullOrWhiteSpace(ExistingApp.Command.Command)) Then
                    AppForExt(App.FriendlyAppName) = App
                End If
            Next

            ' The view does not merge OtherApps by name; of several apps sharing a name, the first
            ' is kept.
            Dim OtherApps As Dictionary(Of String, App) =
                CurrentOpenWithListView.OtherApps.GroupBy(Function(App) App.FriendlyAppName, StringComparer.OrdinalIgnoreCase).
                ToDictionary(Function(Group) Group.Key, Function(Group) Group.First, StringComparer.OrdinalIgnoreCase)
            For Each App As App In RegistryView32OpenWithListView.OtherApps
                Dim ExistingApp As App = Nothing
                If OtherApps.TryGetValue(App.FriendlyAppName, ExistingApp) AndAlso
                    (ExistingApp.DDE Is Nothing OrElse
                    String.IsNullOrWhiteSpace(ExistingApp.Command.Command)) Then
                    OtherApps(App.FriendlyAppName) = App
                End If
            Next

            ' The property setters sort each array by friendly name, so the final order does not
            ' depend on dictionary order.
            Dim result As New OpenWithList(Ext)
            result.AppForExt = AppForExt.Values.ToArray
            result.OtherApps = OtherApps.Values.ToArray
            Return result
        Else
            Dim result As New OpenWithList(Ext)
            result.AppForExt = CurrentOpenWithListView.AppForExt
            result.OtherApps = CurrentOpenWithListView.OtherApps
            Return result
        End If

    End Function

    ''' <summary>
    ''' Splits a registry command line into the executable, or for rundll32 the DLL, and the
    ''' remaining arguments. For '"C:\Program Files\App\app.exe" "%1"', ExecutablePath is the
    ''' unquoted path and Command is '"%1"'. For 'rundll32.exe shell32.dll,Entry %1', UseRunDll is
    ''' set, ExecutablePath is 'shell32.dll' and Command is 'Entry %1'.
    ''' </summary>
    Public Class Command

        Public ReadOnly Property WOW64 As Boolean
        Public ReadOnly Property UseRunDll As Boolean
        Public ReadOnly Property ExecutablePath As String
        ''' <summary>
        ''' Built on each read from ExecutablePath as stored, unexpanded: the system directory, the
        ''' 'system' folder under Windows, and the Windows folder, each joined with the path. They
        ''' matter for bare names such as 'notepad.exe'; GetAppFromShell tries them last.
        ''' </summary>
        Public ReadOnly Property Paths() As String()
            Get
                Return New String() {
                    String.Format("{0}\{1}", Environment.SystemDirectory, ExecutablePath),
                    String.Format("{0}\system\{1}", Environment.GetFolderPath(Environment.SpecialFolder.Windows), ExecutablePath),
                    String.Format("{0}\{1}", Environment.GetFolderPath(Environment.SpecialFolder.Windows), ExecutablePath)}
            End Get
        End Property
        Public ReadOnly Property Command As String
        Public Sub New(CmdLine As String)
            Dim iCmdLineIndex As Integer
            Dim Parts As Tuple(Of String, String) =
                ReadCommandLineToken(cmdline:=CmdLine, startPos:=0, lastPos:=iCmdLineIndex)

            ' rundll32.exe may appear anywhere in the first token, so a full or quoted path also
            ' matches; WOW64 then records whether that path contains SysWow64. The second token is
            ' read from one character past where the first one ended.
            If Parts.Item1.IndexOf("rundll32.exe", StringComparison.OrdinalIgnoreCase) <> -1 Then
                _WOW64 = If(Parts.Item1.IndexOf("SysWow64",
                                                 StringComparison.OrdinalIgnoreCase) = -1, False, True)
                iCmdLineIndex += 1
                Parts = ReadCommandLineToken(cmdline:=CmdLine, startPos:=iCmdLineIndex, lastPos:=iCmdLineIndex)
                If Parts.Item1.Contains(",") Then
                    ' A split limit of 2 keeps any later commas in the command part.
                    Dim DllAndEntry() As String = Parts.Item1.Split({","c}, 2, StringSplitOptions.None)
                    Parts = New Tuple(Of String, String)(DllAndEntry(0), DllAndEntry(1))
                ElseIf Parts.Item2.StartsWith(",") Then
                    ' A quoted DLL ends at its closing quote, so the comma starts the rest: for
                    ' """x.dll"",Entry" Command gets "Entry" as well.
                    Parts = New Tuple(Of String, String)(Parts.Item1, Parts.Item2.Substring(1))
                End If

                _UseRunDll = True
            End If

            _ExecutablePath = Parts.Item1
            _Command = Parts.Item2.Trim
        End Sub
        ''' <summary>
        ''' This constructor leaves WOW64 and UseRunDll False.
        ''' </summary>
        Public Sub New(ExecutablePath As String, Command As String)
            _ExecutablePath = ExecutablePath
            _Command = Command
        End Sub
        ''' <summary>
        ''' Reads one token after skipping whitespace and returns it with the trimmed rest of the
        ''' line; lastPos receives the index of the character that ended the token, or -1 when the
        ''' token ran to the end. A token that begins with a quote ends at the next quote not
        ''' escaped by a backslash. An unquoted token ends at whitespace, except that whitespace
        ''' before a '.exe' is passed over, so unquoted paths with spaces stay whole.
        ''' </summary>
        Private Shared Function ReadCommandLineToken(cmdline As String, startPos As Integer,
                                                     ByRef lastPos As Integer) As Tuple(Of String, String)
            While startPos < cmdline.Length AndAlso Char.IsWhiteSpace(cmdline, startPos)
                startPos += 1
            End While

            ' exePos starts at the first '.exe' anywhere in the line, even before startPos.
            Dim exePos As Integer = cmdline.IndexOf(".exe", StringComparison.OrdinalIgnoreCase)
            Dim quotesRequired As Boolean = startPos < cmdline.Length AndAlso cmdline(startPos) = """"c
            Dim i, endPos As Integer
            Dim escape As Boolean = False

            If quotesRequired Then
                startPos += 1
            End If

            i = startPos
            endPos = -1
            While i < cmdline.Length AndAlso endPos = -1
                Select Case cmdline(i)
                    ' A backslash toggles escape and any other character clears it, so only a
                    ' quote right after an odd run of backslashes counts as escaped; a path such
                    ' as C:\Dir is unaffected.
                    Case "\"c
                        escape = Not escape
                    Case """"c
                        If Not escape Then
                            ' An unescaped quote ends the token whether it opens or closes a
                            ' quoted part; the token leaves out an opening quote because startPos
                            ' was already moved past it.
                            quotesRequired = Not quotesRequired
                            endPos = i
                        End If
                        escape = False
                    Case Else
                        If Not quotesRequired AndAlso Char.IsWhiteSpace(cmdline, i) Then
                            If exePos = -1 Then
                                endPos = i
                            Else
                                ' Trace for 'C:\Program Files\App\app.exe %1': exePos is 24, so
                                ' the space at 10 is passed over. At the space at 28, LastIndexOf
                                ' searches indices 24 to 27, finds '.exe' at 24, and 24 + 4 = 28
                                ' ends the token. When the whitespace does not directly follow
                                ' '.exe', exePos moves to the next '.exe' after it, or to -1 so
                                ' that the next whitespace ends the token.
                                If exePos < i Then
                                    exePos = cmdline.LastIndexOf(".exe", i - 1, i - exePos, StringComparison.OrdinalIgnoreCase)
                                    If exePos + 4 = i Then
                                        endPos = i
                                    Else
                                        exePos = cmdline.IndexOf(".exe", i + 1, StringComparison.OrdinalIgnoreCase)
                                    End If
                                End If
                            End If
                        End If
                        escape = False
                End Select
                i += 1
            End While

            lastPos = endPos

            ' With no end found, the whole remainder is the token and the rest is empty; otherwise
            ' the ending character itself, quote or whitespace, belongs to neither part.
            If endPos = -1 Then
                Return New Tuple(Of String, String)(cmdline.Substring(startPos), String.Empty)
            Else
                Return New Tuple(Of String, String)(cmdline.Substring(startPos, endPos - startPos),
                                                    cmdline.Substring(endPos + 1).Trim())
            End If
        End Function

    End Class

    ''' <summary>
    ''' Read-only holder for one verb's ddeexec data: the DDE message, plus the application, topic
    ''' and ifexec values that GetAppFromShell reads and CreateRegistryOpenCommand writes back.
    ''' </summary>
    Public Class DDEExec
        Public Sub New(Command As String, Application As String, Topic As String, Ifexec As String)
            _Command = Command
            _Application = Application
            _Topic = Topic
            _Ifexec = Ifexec
        End Sub
        Public ReadOnly Property Command As String
        Public ReadOnly Property Application As String
        Public ReadOnly Property Topic As String
        Public ReadOnly Property Ifexec As String
    End Class

    ''' <summary>
    ''' One application found in the registry. ProgIds gathers every progid that resolved to an app
    ''' of this name, keyed ignoring case, and DefaultApp and DefaultProgid search it; Command and
    ''' DDE are Nothing when the executable was not found. Sorting compares FriendlyAppName.
    ''' </summary>
    Public Class App
        Implements IComparable
        ''' <summary>
        ''' Name is the progid or HKCR path the app came from, Action the verb chosen for it, and
        ''' Description its type name.
        ''' </summary>
        Public Class ProgId
            Public Sub New(Name As String, Action As String, Description As String)
                _Name = Name
                _Action = Action
                _Description = Description
            End Sub
            Public ReadOnly Property Name As String
            Public ReadOnly Property Action As String
            Public ReadOnly Property Description As String
        End Class

        ''' <summary>
        ''' Makes this app the current user's handler for Ext in up to three places under HKCU: a
        ''' progid under Software\Classes, the FileExts OpenWithProgids and OpenWithList records,
        ''' and the UserChoice key. The progid used is the first one ProgIds enumerates; with none,
        ''' an Applications\&lt;exe name&gt; entry with an open command is registered first and used
        ''' instead.
        ''' </summary>
        Public Sub SetDefault(Ext As String)
            Dim WriteUserChoice As Boolean = True

            Dim strProgId = If(ProgIds.Count = 0, Nothing, ProgIds.First.Value.Name)

            If String.IsNullOrWhiteSpace(strProgId) Then
                strProgId = Path.GetFileName(Command.ExecutablePath)
                Using hkcu = Registry.CurrentUser
                    Using rk = hkcu.CreateSubKey(String.Format("Software\Classes\Applications\{0}\shell\open",
                                                               strProgId),
                                                 RegistryKeyPermissionCheck.ReadWriteSubTree)
                        CreateRegistryOpenCommand(Me, rk)
                    End Using
                End Using
                strProgId = String.Format("Applications\{0}", strProgId)
            End If

            ' A blank extension or '.' skips every association write; only the shell notification
            ' at the end still runs.
            If Not String.IsNullOrWhiteSpace(Ext) AndAlso Ext <> "." Then
                Dim Id As String
                Using hkcu = Registry.CurrentUser

                    Using rk = hkcu.CreateSubKey(String.Format("Software\Classes\{0}", Ext), RegistryKeyPermissionCheck.ReadWriteSubTree)
                        Id = rk.GetValue(Of String)(Nothing)

                        ' The extension's class key is taken over only when it has no default
                        ' progid or already names one with this code's own prefix.
                        If String.IsNullOrWhiteSpace(Id) OrElse Id.StartsWith("Quasavel.AssocFile", StringComparison.OrdinalIgnoreCase) Then
                            WriteUserChoice = False

                            ' For ".txt" this gives "Quasavel.AssocFile.txt".
                            Id = String.Format("Quasavel.AssocFile{0}", Ext)
                            rk.SetValue(Nothing, Id)

                            Using rkProgId = hkcu.CreateSubKey(String.Format("Software\Classes\{0}", Id),
                                                               RegistryKeyPermissionCheck.ReadWriteSubTree)
                                ' The new progid gets the first ProgId's description as its type
                                ' name, the icon as 'path' or 'path,index', and an open verb
                                ' rebuilt from this app's Command and DDE.
                                If ProgIds.Count > 0 Then
                                    rkProgId.SetValue(Nothing, ProgIds.First.Value.Description)
                                End If
                                If DefaultIcon IsNot Nothing Then
                                    Using rkDefaultIcon As RegistryKey = rkProgId.CreateSubKey("DefaultIcon",
                                                                                               RegistryKeyPermissionCheck.ReadWriteSubTree)
                                        rkDefaultIcon.SetValue(Nothing, If(DefaultIcon.Index Is Nothing,
                                                                           DefaultIcon.Path,
                                                                           String.Format("{0},{1}", DefaultIcon.Path, DefaultIcon.Index)))
                                    End Using
                                End If

                                Using rkProgIdOpen = rkProgId.CreateSubKey("shell\open",
                                                                           RegistryKeyPermissionCheck.ReadWriteSubTree)
                                    CreateRegistryOpenCommand(Me, rkProgIdOpen)
                                End Using

                            End Using
                        End If

                    End Using
                End Using

                Using hkcu = Registry.CurrentUser
                    Using rk = hkcu.CreateSubKey(String.Format("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\{0}", Ext), RegistryKeyPermissionCheck.ReadWriteSubTree)
                        ' Id is the class key's progid, whether foreign or just written; it is
                        ' added to OpenWithProgids only when that key has no values yet, as a
                        ' value with empty binary data.
                        If Not String.IsNullOrWhiteSpace(Id) Then
                            Using rkOpenWithProgids = rk.CreateSubKey("OpenWithProgids", RegistryKeyPermissionCheck.ReadWriteSubTree)
                                If rkOpenWithProgids.GetValueNames.Length = 0 Then
                                    rkOpenWithProgids.SetValue(Id, New Byte() {})
                                End If
                            End Using
                        End If

                        ' Substring(13) strips 'Applications\'. Slots a to z are scanned: an empty
                        ' slot takes the name and its letter is put first in MRUList; a slot
                        ' already holding the name, compared case-sensitively, is moved to the
                        ' front. With MRUList 'ab', a='x.exe' and b='y.exe', choosing 'y.exe'
                        ' gives 'ba' and choosing 'z.exe' fills c and gives 'cab'. With all 26
                        ' slots held by other names, nothing changes.
                        If strProgId.StartsWith("Applications\", StringComparison.OrdinalIgnoreCase) Then
                            Using rkOpenWithList = rk.CreateSubKey("OpenWithList", RegistryKeyPermissionCheck.ReadWriteSubTree)
                                Dim AppName = strProgId.Substring(13)

                                For Each ch As Char In "abcdefghijklmnopqrstuvwxyz"
                                    Dim Value = rkOpenWithList.GetValue(Of String)(ch)

                                    If String.IsNullOrWhiteSpace(Value) Then
                                        rkOpenWithList.SetValue(ch, AppName)

                                        rkOpenWithList.SetValue("MRUList",
                                                                String.Format("{0}{1}", ch, rkOpenWithList.GetValue(Of String)("MRUList",
                                                                                                                               String.Empty)))

                                        Exit For
                                    ElseIf Value = AppName Then
                                        rkOpenWithList.SetValue("MRUList",
                                                                String.Format("{0}{1}",
                                                                              ch,
                                                                              rkOpenWithList.GetValue(Of String)("MRUList",
                                                                                                                 String.Empty).Replace(ch, "")))
                                        Exit For
                                    End If
                                Next

                            End Using
                        End If


                        ' WriteUserChoice is True only when HKCU\Software\Classes\<ext> already names some
                        ' other progid. In that case the choice is written to UserChoice. When
                        ' this code's own progid was written above, UserChoice is left alone.
                        If WriteUserChoice Then
                            ' A Deny SetValue rule for the current user, as added at the end of
                            ' this block, would make the ProgId write fail, so when UserChoice
                            ' exists that rule is removed first, with the key opened for
                            ' ChangePermissions; otherwise the key is just created.
                            Dim FileExtsSubKeyNames As HashSet(Of String) = New HashSet(Of String)(rk.GetSubKeyNames, StringComparer.OrdinalIgnoreCase)

                            If FileExtsSubKeyNames.Contains("UserChoice") Then
                                Using rkUserChoice = rk.OpenSubKey("UserChoice", RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.ReadPermissions Or RegistryRights.ChangePermissions)
                                    Dim rs = rkUserChoice.GetAccessControl
                                    rs.RemoveAccessRule(New RegistryAccessRule(WindowsIdentity.GetCurrent.User,
                                                                               RegistryRights.SetValue,
                                                                               AccessControlType.Deny))
                                    rkUserChoice.SetAccessControl(rs)
                                End Using
                            Else
                                Using rkUserChoice = rk.CreateSubKey("UserChoice")

                                End Using

                            End If

                            ' After ProgId is written, the Deny SetValue rule is added, so further
                            ' value writes by this user to UserChoice are refused until a later
                            ' call removes the rule again.
                            Using rkUserChoice = rk.CreateSubKey("UserChoice", RegistryKeyPermissionCheck.ReadWriteSubTree)
                                rkUserChoice.SetValue("ProgId", strProgId)


                                Dim rs = rkUserChoice.GetAccessControl
                                rs.SetAccessRule(New RegistryAccessRule(WindowsIdentity.GetCurrent.User,
                                                                        RegistryRights.SetValue,
                                                                        AccessControlType.Deny))

                                rkUserChoice.SetAccessControl(rs)
                            End Using
                        End If

                    End Using
                End Using
            End If

            ' SHCNE_ASSOCCHANGED tells the shell that associations changed so it refreshes them;
            ' this event uses no item pointers, so both are passed as zero.
            SHChangeNotify(HChangeNotifyEventID.SHCNE_ASSOCCHANGED, HChangeNotifyFlags.SHCNF_IDLIST, IntPtr.Zero, IntPtr.Zero)

        End Sub

        Public ReadOnly Property ProgIds As Dictionary(Of String, ProgId)
        ''' <summary>
        ''' Writes a verb's command, and its ddeexec data when present, under the given verb key in
        ''' the form GetAppFromShell reads back; it expects App.Command to be set. A rundll32 app
        ''' becomes '%SystemRoot%\system32\rundll32.exe "shell32.dll",Entry %1', which Command
        ''' parses back through its quoted-DLL case; any other becomes '"C:\a.exe" %1'. DDE subkeys
        ''' are written only for non-blank parts.
        ''' </summary>
        Private Shared Sub CreateRegistryOpenCommand(App As App, OpenRegistryKey As RegistryKey)
            Using rkverbcommand = OpenRegistryKey.CreateSubKey("command", RegistryKeyPermissionCheck.ReadWriteSubTree)

                If App.Command.UseRunDll Then
                    rkverbcommand.SetValue(Nothing,
                                           String.Format("%SystemRoot%\system32\rundll32.exe ""{0}"",{1}",
                                                         App.Command.ExecutablePath, App.Command.Command))
                Else
                    rkverbcommand.SetValue(Nothing,
                                           String.Format("""{0}"" {1}",
                                                         App.Command.ExecutablePath, App.Command.Command))
                End If

            End Using

            If App.DDE IsNot Nothing Then
                Using rkverbDDE = OpenRegistryKey.CreateSubKey("ddeexec", RegistryKeyPermissionCheck.ReadWriteSubTree)
                    rkverbDDE.SetValue(Nothing, App.DDE.Command)

                    If Not String.IsNullOrWhiteSpace(App.DDE.Application) Then
                        Using rkApplication = rkverbDDE.CreateSubKey("application", RegistryKeyPermissionCheck.ReadWriteSubTree)
                            rkApplication.SetValue(Nothing, App.DDE.Application)
                        End Using
                    End If
                    If Not String.IsNullOrWhiteSpace(App.DDE.Topic) Then
                        Using rkTopic = rkverbDDE.CreateSubKey("topic", RegistryKeyPermissionCheck.ReadWriteSubTree)
                            rkTopic.SetValue(Nothing, App.DDE.Topic)
                        End Using
                    End If
                    If Not String.IsNullOrWhiteSpace(App.DDE.Ifexec) Then
                        Using rkIfexec = rkverbDDE.CreateSubKey("ifexec", RegistryKeyPermissionCheck.ReadWriteSubTree)
                            rkIfexec.SetValue(Nothing, App.DDE.Ifexec)
                        End Using
                    End If
                End Using
            End If
        End Sub

        ''' <summary>
        ''' A ProgId with a blank Name is not stored, so ProgIds can start empty; SetDefault then
        ''' falls back to registering an Applications entry.
        ''' </summary>
        Public Sub New(ProgId As ProgId,
                       FriendlyAppName As String, CompanyName As String, Command As Command, DDE As DDEExec,
                       DefaultIcon As Helper.ResourcePath, HasFriendlyName As Boolean)
            _ProgIds = New Dictionary(Of String, ProgId)(StringComparer.OrdinalIgnoreCase)
            If Not String.IsNullOrWhiteSpace(ProgId.Name) Then
                _ProgIds(ProgId.Name) = ProgId
            End If
            _FriendlyAppName = FriendlyAppName
            _CompanyName = CompanyName
            _Command = Command
            _DDE = DDE
            _DefaultIcon = DefaultIcon
            _HasFriendlyName = HasFriendlyName
        End Sub
        ''' <summary>
        ''' Same as the constructor above, except that DefaultIcon stays Nothing.
        ''' </summary>
        Public Sub New(ProgId As ProgId,
               FriendlyAppName As String, CompanyName As String, Command As Command, DDE As DDEExec,
               HasFriendlyName As Boolean)
            _ProgIds = New Dictionary(Of String, ProgId)(StringComparer.OrdinalIgnoreCase)
            If Not String.IsNullOrWhiteSpace(ProgId.Name) Then
                _ProgIds(ProgId.Name) = ProgId
            End If
            _FriendlyAppName = FriendlyAppName
            _CompanyName = CompanyName
            _Command = Command
            _DDE = DDE
            _HasFriendlyName = HasFriendlyName
        End Sub

        Private ReadOnly _FriendlyAppName As String

        ''' <summary>
        ''' Never returns Nothing: apps built without a name report an empty string, so dictionaries
        ''' keyed by name and sorting can use it directly.
        ''' </summary>
        Public ReadOnly Property FriendlyAppName As String
            Get
                Return If(Me._FriendlyAppName Is Nothing,
                          String.Empty, Me._FriendlyAppName)
            End Get
        End Property
        Public ReadOnly Property CompanyName As String

        Public ReadOnly Property Command As Command
        Public ReadOnly Property DDE As DDEExec

        Public ReadOnly Property DefaultIcon As Helper.ResourcePath

        Public ReadOnly Property HasFriendlyName As Boolean

        ''' <summary>
        ''' Culture-sensitive comparison of friendly names; the sorting in the AppForExt and
        ''' OtherApps setters depends on it, and obj must be an App.
        ''' </summary>
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            Return Me.FriendlyAppName.CompareTo(CType(obj, App).FriendlyAppName)
        End Function
    End Class

    ''' <summary>
    ''' Records the three progids that DefaultApp and DefaultProgid try in order. It reads HKCU and
    ''' HKCR through Registry's default-view keys, not through a view's RegistryView.
    ''' </summary>
    Private Sub New(ext As String)
        _ext = ext
        Using rkFileExts As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts")

            Using rkFileExtsExt As RegistryKey = rkFileExts.OpenSubKey(ext)
                If rkFileExtsExt IsNot Nothing Then
                    Using rkUserChoice As RegistryKey = rkFileExtsExt.OpenSubKey("UserChoice")
                        If rkUserChoice IsNot Nothing Then
                            _UserChoiceProgid = rkUserChoice.GetValue("Progid")
                        End If
                    End Using
                End If
            End Using
        End Using


        Using rkext As RegistryKey = Registry.ClassesRoot.OpenSubKey(ext)
            If rkext IsNot Nothing Then

                _PerceivedType = rkext.GetValue("PerceivedType")

                _DefaultProgid = rkext.GetValue(Nothing)
                ' With no default progid on the extension, the first OpenWithProgids value name
                ' stands in.
                If _DefaultProgid Is Nothing Then
                    Using rkextowps As RegistryKey = rkext.OpenSubKey("OpenWithProgids")
                        If rkextowps IsNot Nothing AndAlso rkextowps.ValueCount <> 0 Then
                            _DefaultProgid = rkextowps.GetValueNames()(0)
                        End If
                    End Using
                End If

                If _DefaultProgid IsNot Nothing Then

                    ' A name beginning with 'CLSID', compared case-sensitively, is replaced by the
                    ' default value of its Progid subkey when that subkey exists.
                    If _DefaultProgid.StartsWith("CLSID") Then
                        Using rkdefprogid As RegistryKey = Registry.ClassesRoot.OpenSubKey(_DefaultProgid)
                            If rkdefprogid IsNot Nothing Then
                                Using rkdefprogidprogid As RegistryKey = rkdefprogid.OpenSubKey("Progid")
                                    If rkdefprogidprogid IsNot Nothing Then
                                        _DefaultProgid = rkdefprogidprogid.GetValue(Nothing)
                                    End If
                                End Using
                            End If
                        End Using
                    End If

                    ' When the progid has a CurVer naming an existing key that has a shell subkey,
                    ' the CurVer progid replaces it; otherwise the progid stays as it was.
                    Using rkdefprogid As RegistryKey = Registry.ClassesRoot.OpenSubKey(_DefaultProgid)

                        If rkdefprogid IsNot Nothing Then
                            Using rkdefprogidcurver As RegistryKey = rkdefprogid.OpenSubKey("CurVer")
                                If rkdefprogidcurver IsNot Nothing Then
                                    Dim CurVerProgid = rkdefprogidcurver.GetValue(Nothing)

                                    Using rkCurVer = Registry.ClassesRoot.OpenSubKey(CurVerProgid)
                                        If rkCurVer IsNot Nothing Then
                                            Using rkshell = rkCurVer.OpenSubKey("shell")
                                                If rkshell IsNot Nothing Then
                                                    _DefaultProgid = CurVerProgid
                                                End If
                                            End Using
                                        End If
                                    End Using

                                End If
                            End Using
                        End If
                    End Using
                End If
            End If
        End Using

    End Sub

    Private ReadOnly _ext As String
    ''' <summary>
    ''' Any of these three may stay Nothing when its key or value is absent; the properties below
    ''' test each one before use.
    ''' </summary>
    Private ReadOnly _UserChoiceProgid As String
    Private ReadOnly _DefaultProgid As String

    Private ReadOnly _PerceivedType As String

    ''' <summary>
    ''' Looks in the sorted AppForExt for a ProgId named, in order, by the user choice, the
    ''' extension's default progid, then the perceived type; the first app in sort order holding it
    ''' wins. Returns Nothing when none matches.
    ''' </summary>
    Public ReadOnly Property DefaultProgid As App.ProgId
        Get
            Dim FoundProgId As App.ProgId = Nothing

            If _UserChoiceProgid IsNot Nothing Then
                For Each App As App In _AppForExt
                    If App.ProgIds.TryGetValue(_UserChoiceProgid, FoundProgId) Then
                        Return FoundProgId
                    End If
                Next
            End If

            If _DefaultProgid IsNot Nothing Then
                For Each App As App In _AppForExt
                    If App.ProgIds.TryGetValue(_DefaultProgid, FoundProgId) Then
                        Return FoundProgId
                    End If
                Next
            End If

            If _PerceivedType IsNot Nothing Then
                For Each App As App In _AppForExt
                    If App.ProgIds.TryGetValue(_PerceivedType, FoundProgId) Then
                        Return FoundProgId
                    End If
                Next
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same search order as DefaultProgid, but returns the App holding the progid instead of the
    ''' ProgId.
    ''' </summary>
    Public ReadOnly Property DefaultApp As App
        Get
            If _UserChoiceProgid IsNot Nothing Then
                For Each App In _AppForExt
                    If App.ProgIds.ContainsKey(_UserChoiceProgid) Then
                        Return App
                    End If
                Next
            End If

            If _DefaultProgid IsNot Nothing Then
                For Each App In _AppForExt
                    If App.ProgIds.ContainsKey(_DefaultProgid) Then
                        Return App
                    End If
                Next
            End If

            If _PerceivedType IsNot Nothing Then
                For Each App In _AppForExt
                    If App.ProgIds.ContainsKey(_PerceivedType) Then
                        Return App
                    End If
                Next
            End If

            Return Nothing
        End Get
    End Property

    Private _AppForExt As App()
    Public Property AppForExt As App()
        Get
            Return _AppForExt
        End Get
        Private Set(value As App())
            _AppForExt = value
            ' Array.Sort reorders the given array in place; in a 32-bit process that is the view's
            ' own array.
            Array.Sort(_AppForExt)
        End Set
    End Property

    ''' <summary>
    ''' When an app in AppForExt matches, the answer is whether it lacks a Command, which marks an
    ''' app whose executable was not found. Otherwise it is True when the default or user-choice
    ''' progid exists as an HKCR key, that is, a progid exists that no listed app carries.
    ''' </summary>
    Public ReadOnly Property IsUnknownApp As Boolean
        Get
            If DefaultApp IsNot Nothing Then
                Return DefaultApp.Command Is Nothing
            End If

            ' Static: the lambda is created once per instance and reused on later reads.
            Static isProgidExists As Func(Of String, Boolean) =
                Function(Progid As String) As Boolean
                    If String.IsNullOrWhiteSpace(Progid) Then
                        Return False
                    End If
                    Using HKEY_CLASSES_ROOT As RegistryKey = Registry.ClassesRoot

                        Using HKEY_CLASSES_ROOT_SUBKEY As RegistryKey = HKEY_CLASSES_ROOT.OpenSubKey(Progid)
                            Return HKEY_CLASSES_ROOT_SUBKEY IsNot Nothing
                        End Using
                    End Using
                End Function

            Return (isProgidExists(_DefaultProgid) OrElse isProgidExists(_UserChoiceProgid))

        End Get
    End Property

    Private _OtherApps As App()

    Public Property OtherApps As App()
        Get
            Return _OtherApps
        End Get
        Private Set(value As App())
            _OtherApps = value
            ' Like AppForExt, sorted by friendly name on assignment.
            Array.Sort(_OtherApps)
        End Set
    End Property

End Class
