' Lists the file extensions that an application declares, shows each extension's current default
' handler next to the application's proposed one, and lets the user pick which extensions to
' reassign. The constructor fetches the application's open actions over the channel and wraps each
' extension in an Extension record. Each record is stored in its list view row's Tag. Two image
' keys are registered per extension, "ext|Current" and "ext|New", so that checking a row only
' swaps the key. The select-all checkbox and the item-checked handler update each other, and
' SelectAllCheckBox.Tag keeps them from looping. Saving sets the application as default for every
' checked row, with paths rooted on the virtual disk drive letter.
Imports Quasavel.IPCCore
Imports System.IO
Imports Quasavel.Win32

Public Class FrmSetAssociations

    ''' <summary>
    ''' Returns a 16-pixel bitmap, or Nothing if loading or extraction throws, so callers can fall
    ''' back to another image. A missing index means icon 0.
    ''' </summary>
    Private Function GetIcon(ByVal Path As String, ByVal Index As Integer?) As Bitmap
        Dim Bmp As Bitmap

        ' The extension test ignores case, so ".ICO" counts as an icon file too.
        If System.IO.Path.GetExtension(Path).EqualsOrdinalIgnoreCase(".ico") Then
            'If it's an icon file, then load it directly
            Try
                Using Icon As New Icon(Path)
                    Bmp = Icon.ToBitmap(16)
                End Using
            Catch
                Return Nothing
            End Try
        Else
            'Else get the icon from the index
            Try
                Using Icon As Icon = Helper.ExtractIcon(Path, If(Index.HasValue, Index, 0))
                    Bmp = Icon.ToBitmap(16)
                End Using
            Catch
                Return Nothing
            End Try
        End If

        Return Bmp
    End Function
    ''' <summary>
    ''' Stays 0 when the constructor returns early without filling the list.
    ''' </summary>
    Public ReadOnly Property ExtensionsCount As Integer
        Get
            Return ExtensionListView.Items.Count
        End Get
    End Property

    ''' <summary>
    ''' Immutable record tying one lower-cased extension to its current association and to the
    ''' application entry that declared it.
    ''' </summary>
    Public Class Extension

        Private ReadOnly _Extension As String
        Private ReadOnly _OpenWith As OpenWithList
        Private ReadOnly _App As Channel.OpenWithAppWithExtensions

        Public ReadOnly Property Extension As String
            Get
                Return _Extension
            End Get
        End Property
        Public ReadOnly Property OpenWith As OpenWithList
            Get
                Return _OpenWith
            End Get
        End Property
        Public ReadOnly Property App As Channel.OpenWithAppWithExtensions
            Get
                Return _App
            End Get
        End Property

        Public Sub New(ByVal Extension As String, ByVal OpenWith As OpenWithList, ByVal App As Channel.OpenWithAppWithExtensions)
            _Extension = Extension
            _OpenWith = OpenWith
            _App = App
        End Sub

    End Class

    Public Sub New(ByVal AppName As String)
        InitializeComponent()

        Me.SetIcon()

        Dim Channel As Channel = channel.GetChannel()
        ' The request carries this process id and the UI culture LCID.
        Dim OpenWithWithExtensions As Channel.AppOpenActionsWithExtensions = Channel.OnGetAppOpenActionsWithExtensions(Process.GetCurrentProcess.Id, AppName, System.Globalization.CultureInfo.CurrentUICulture.LCID)

        ' On either early return the form keeps its designer texts and has an empty list.
        If OpenWithWithExtensions Is Nothing Then
            Return
        End If

        If OpenWithWithExtensions.OpenWithAppWithExtensions.Length = 0 Then
            Return
        End If

        Me.Text = Resource.My.Resources.UI.SetAssociations
        Me.TitleLabel.Text = String.Format(Resource.My.Resources.UI.SetAssociationsTitle, OpenWithWithExtensions.AppName)
        Me.TipLabel.Text = String.Format(Resource.My.Resources.UI.SetAssociationsTip, OpenWithWithExtensions.AppName)

        Me.SelectAllCheckBox.Text = Resource.My.Resources.UI.SelectAll
        Me.NameColumnHeader.Text = Resource.My.Resources.UI.Name
        Me.DescriptionColumnHeader.Text = Resource.My.Resources.UI.Description
        Me.CurrentDefaultColumnHeader.Text = Resource.My.Resources.UI.CurrentDefault
        Me.NewDefaultColumnHeader.Text = Resource.My.Resources.UI.NewDefault

        Me.SaveButton.Text = Resource.My.Resources.UI.SaveAmp
        Me.Cancel_Button.Text = Resource.My.Resources.Resources.Cancel

        Dim ExtensionsList As New List(Of Extension)

        If OpenWithWithExtensions IsNot Nothing Then
            For Each OpenApp As Channel.OpenWithAppWithExtensions In OpenWithWithExtensions.OpenWithAppWithExtensions
                For Each Ext As String In OpenApp.Extensions
                    ' Wildcard entries get no row; only concrete extensions are listed.
                    If Ext = "*" Then
                        Continue For
                    End If
                    ' The stored key is lower case and the lookup uses the dotted form, e.g. "TXT"
                    ' gives key "txt" and lookup ".TXT".
                    ExtensionsList.Add(New Extension(Ext.ToLower, OpenWithList.GetOpenWithList(String.Format(".{0}", Ext), True), OpenApp))
                Next
            Next

            Dim GenericDocument As Bitmap = Resource.My.Resources.UI.GenericDocument
            ' This is set before any rows exist, so the select-all handler has nothing to change
            ' here.
            SelectAllCheckBox.Checked = True

            ' Ordering by upper case makes the list order case-insensitive.
            For Each Ext As Extension In ExtensionsList.OrderBy(Function(Item) Item.Extension.ToUpper)
                Dim Icon As Bitmap = GenericDocument

                ' The current icon comes from the default app only when that app has both a
                ' command and an icon; otherwise the generic document stays.
                If Ext.OpenWith.DefaultApp IsNot Nothing AndAlso Ext.OpenWith.DefaultApp.Command IsNot Nothing AndAlso Ext.OpenWith.DefaultApp.DefaultIcon IsNot Nothing Then
                    Dim AppIcon As Bitmap = GetIcon(Ext.OpenWith.DefaultApp.DefaultIcon.Path, Ext.OpenWith.DefaultApp.DefaultIcon.Index)
                    Icon = If(AppIcon IsNot Nothing, AppIcon, Icon)
                End If

                ExtensionImageList.Images.Add(String.Format("{0}|Current", Ext.Extension), Icon)


                ' Icon still holds the current image here, so if the app icon fails, the "New"
                ' image repeats the current one.
                If Ext.App.DefaultIcon IsNot Nothing AndAlso Ext.App.DefaultIcon.IconPath IsNot Nothing Then
                    Dim AppIcon As Bitmap = GetIcon(Ext.App.DefaultIcon.IconPath, Ext.App.DefaultIcon.Index)
                    Icon = If(AppIcon IsNot Nothing, AppIcon, Icon)
                End If

                ExtensionImageList.Images.Add(String.Format("{0}|New", Ext.Extension), Icon)


                ' A row starts checked only when nothing usable handles the extension now: no
                ' default app, no command, or an unknown app.
                Dim Checked As Boolean = (Ext.OpenWith.DefaultApp Is Nothing OrElse Ext.OpenWith.DefaultApp.Command Is Nothing OrElse Ext.OpenWith.IsUnknownApp)

                ' Columns are the dotted extension, file description, current handler name and app
                ' description, and every row starts with the "New" image. Checked rows describe
                ' the file with the app's text first, then the ProgId description, then the
                ' generic text.
                Me.ExtensionListView.Items.Add(New ListViewItem({String.Format(".{0}", Ext.Extension), If(Checked, If(String.IsNullOrEmpty(Ext.App.FileDescription), If(Ext.OpenWith.DefaultProgid IsNot Nothing, Ext.OpenWith.DefaultProgid.Description, String.Format(Resource.My.Resources.UI.GenericFileDescription, Ext.Extension.ToUpper)), Ext.App.FileDescription), Ext.OpenWith.DefaultProgid.Description), If(Ext.OpenWith.DefaultApp IsNot Nothing AndAlso Ext.OpenWith.DefaultApp.Command IsNot Nothing, Ext.OpenWith.DefaultApp.FriendlyAppName, If(Ext.OpenWith.IsUnknownApp, Resource.My.Resources.UI.UnknownApplication, Resource.My.Resources.UI.None)), Ext.App.Description}, String.Format("{0}|New", Ext.Extension)) With {.Checked = Checked, .Tag = Ext})
            Next
        End If
    End Sub

    Private Sub SelectAllCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllCheckBox.CheckedChanged
        ' A non-null Tag marks a change made by the item handler, which must not rewrite the rows.
        If SelectAllCheckBox.Tag IsNot Nothing Then
            Return
        End If

        If SelectAllCheckBox.Checked Then
            For Each Item As ListViewItem In Me.ExtensionListView.Items
                Item.Checked = True
            Next
        Else
            ' Unchecking does not clear every row. It restores the initial selection, using the
            ' same test as the constructor.
            For Each Item As ListViewItem In Me.ExtensionListView.Items
                Dim Ext As Extension = Item.Tag
                Item.Checked = (Ext.OpenWith.DefaultApp Is Nothing OrElse Ext.OpenWith.DefaultApp.Command Is Nothing OrElse Ext.OpenWith.IsUnknownApp)
            Next
        End If
    End Sub

    Private Sub ExtensionListView_ItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ExtensionListView.ItemChecked
        ' Item text is ".txt", so Substring(1) gives "txt" to match the constructor's image keys.
        e.Item.ImageKey = String.Format(If(e.Item.Checked, "{0}|New", "{0}|Current"), e.Item.Text.Substring(1))

        Dim Ext As Extension = e.Item.Tag

        If e.Item.Checked Then
            e.Item.SubItems(1).Text = If(String.IsNullOrEmpty(Ext.App.FileDescription), If(Ext.OpenWith.DefaultProgid IsNot Nothing, Ext.OpenWith.DefaultProgid.Description, String.Format(Resource.My.Resources.UI.GenericFileDescription, Ext.Extension.ToUpper)), Ext.App.FileDescription)
        Else
            e.Item.SubItems(1).Text = If(Ext.OpenWith.DefaultProgid IsNot Nothing, Ext.OpenWith.DefaultProgid.Description, String.Format(Resource.My.Resources.UI.GenericFileDescription, Ext.Extension.ToUpper))
        End If

        ' Without the flag, setting Checked to False after unchecking one row would reset every
        ' row. With 3 rows and 2 checked, the box simply turns off.
        SelectAllCheckBox.Tag = True
        SelectAllCheckBox.Checked = (ExtensionListView.CheckedItems.Count = ExtensionListView.Items.Count)
        SelectAllCheckBox.Tag = Nothing
    End Sub

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        ' Paths take the form "<letter>:\$Apps\<AppName><path>". For example, "Q", "Editor" and
        ' "\bin\ed.exe" give "Q:\$Apps\Editor\bin\ed.exe", so the path part must start with a
        ' separator.
        Dim DriveLetter As String = channel.GetChannel.OnGetVirtualDiskDriveLetter()

        For Each Item As ListViewItem In ExtensionListView.Items
            If Item.Checked Then
                Dim Ext As Extension = Item.Tag
                ' The new handler has empty ProgId names, the app's file description and company,
                ' and the command on the virtual disk. The DDE settings and icon are added only
                ' when the app supplies them.
                Dim App As New OpenWithList.App(New OpenWithList.App.ProgId(String.Empty, String.Empty, Ext.App.FileDescription), String.Empty, Ext.App.CompanyName, New OpenWithList.Command(String.Format("{0}:\$Apps\{1}{2}", DriveLetter, Ext.App.AppName, Ext.App.ExecutablePath), Ext.App.Command), If(Ext.App.DDEExec Is Nothing, Nothing, New OpenWithList.DDEExec(Ext.App.DDEExec.Command, Ext.App.DDEExec.Application, Ext.App.DDEExec.Topic, Ext.App.DDEExec.Ifexec)), If(Ext.App.DefaultIcon Is Nothing, Nothing, New Win32.Helper.ResourcePath(String.Format("{0}:\$Apps\{1}{2}", DriveLetter, Ext.App.AppName, Ext.App.DefaultIcon.IconPath), Ext.App.DefaultIcon.Index)), False)
                ' Item.Text is the dotted extension, e.g. ".txt".
                App.SetDefault(Item.Text)
            End If
        Next
    End Sub

End Class
