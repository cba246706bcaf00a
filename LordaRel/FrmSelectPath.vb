''' <summary>
''' Lets the user choose a folder, a file to save or an existing file to load, either by typing a
''' path or by browsing. The constructor fixes the mode and seeds the text box and that mode's
''' browse dialog with the default path and filter. The mode then drives one check used in two
''' places: typing updates an error marker as the text changes, and OK refuses to close while the
''' check fails. After a DialogResult of OK, callers read Path and CreateFolder; the checkbox is
''' shown only when AskCreateFolder was passed as True.
''' </summary>
Public Class FrmSelectPath
    Private _AskCreateFolder As Boolean

    Private _SelectPath As SelectPathType
    Public ReadOnly Property AskCreateFolder As Boolean
        Get
            Return _AskCreateFolder
        End Get
    End Property
    Public ReadOnly Property CreateFolder As Boolean
        Get
            Return CreateFolderCheckBox.Checked
        End Get
    End Property
    ''' <summary>
    ''' Returns the text box contents as they stand, including after Cancel, so read it only after
    ''' OK.
    ''' </summary>
    Public ReadOnly Property Path As String
        Get
            Return PathTextBox.Text
        End Get
    End Property

    Public ReadOnly Property SelectPath As SelectPathType
        Get
            Return _SelectPath
        End Get
    End Property


    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        ' Each mode checks something different: Folder needs the folder itself, SaveFile needs
        ' only the containing folder because the file may be new, and LoadFile needs the file. On
        ' failure a message is shown and Exit Sub leaves the dialog open with no DialogResult set.
        Select Case SelectPath
            Case SelectPathType.Folder
                If My.Computer.FileSystem.DirectoryExists(PathTextBox.Text) = False Then
                    MsgBox(Global.LordaRel.My.Resources.UI.FolderNotExisted, MsgBoxStyle.Information)
                    Exit Sub
                End If
            Case SelectPathType.SaveFile
                ' For example, "C:\Data\out.txt" passes when "C:\Data" exists, even if out.txt
                ' does not.
                If My.Computer.FileSystem.DirectoryExists(GetParentPath(PathTextBox.Text)) = False Then
                    MsgBox(Global.LordaRel.My.Resources.UI.FolderNotExisted, MsgBoxStyle.Information)
                    Exit Sub
                End If
            Case SelectPathType.LoadFile
                If My.Computer.FileSystem.FileExists(PathTextBox.Text) = False Then
                    MsgBox(Global.LordaRel.My.Resources.UI.FileNotExisted, MsgBoxStyle.Information)
                    Exit Sub
                End If
        End Select

        ' Reached only when the current mode's check passed.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SelectPathButton_Click(sender As System.Object, e As System.EventArgs) Handles SelectPathButton.Click
        ' If the browse dialog is cancelled, the text box keeps its current text.
        Select Case _SelectPath
            Case SelectPathType.Folder
                If FolderBrowserDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    PathTextBox.Text = FolderBrowserDialog.SelectedPath
                End If
            Case SelectPathType.SaveFile
                If SaveFileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    PathTextBox.Text = SaveFileDialog.FileName
                End If
            Case SelectPathType.LoadFile
                If OpenFileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    PathTextBox.Text = OpenFileDialog.FileName
                End If
        End Select


    End Sub


    Public Sub New(ByVal DefaultPath As String, ByVal AskCreateFolder As Boolean, ByVal Filter As String, ByVal SelectPath As SelectPathType)
        ' Set before PathTextBox.Text is assigned below, because that assignment raises
        ' TextChanged whenever the text differs, and the handler reads SelectPath to mark a
        ' failing default path at once.
        _AskCreateFolder = AskCreateFolder
        _SelectPath = SelectPath
        InitializeComponent()

        Me.SetIcon()

        OK_Button.Text = Global.LordaRel.My.Resources.Resources.OK
        Cancel_Button.Text = Global.LordaRel.My.Resources.Resources.Cancel
        GroupBox1.Text = Global.LordaRel.My.Resources.UI.SelectPath
        CreateFolderCheckBox.Text = Global.LordaRel.My.Resources.UI.CreateFolder
        SelectPathButton.Text = Global.LordaRel.My.Resources.Resources.Browse
        Me.Text = Global.LordaRel.My.Resources.UI.SelectPath
        ' When hidden, CreateFolder still reports the box's Checked state.
        CreateFolderCheckBox.Visible = AskCreateFolder
        PathTextBox.Text = DefaultPath

        ' Only the browse dialog for the chosen mode is seeded, so Filter has no effect in Folder
        ' mode.
        Select Case SelectPath
            Case SelectPathType.Folder
                FolderBrowserDialog.SelectedPath = DefaultPath
            Case SelectPathType.SaveFile
                SaveFileDialog.Filter = Filter
                SaveFileDialog.FileName = DefaultPath
            Case SelectPathType.LoadFile
                OpenFileDialog.Filter = Filter
                OpenFileDialog.FileName = DefaultPath
        End Select

    End Sub

    ''' <summary>
    ''' Applies the same checks as OK on every text change, but only marks the box; passing
    ''' String.Empty clears the marker.
    ''' </summary>
    Private Sub PathTextBox_TextChanged(sender As System.Object, e As System.EventArgs) Handles PathTextBox.TextChanged
        Select Case SelectPath
            Case SelectPathType.Folder
                If My.Computer.FileSystem.DirectoryExists(PathTextBox.Text) = False Then
                    ErrorProvider.SetError(PathTextBox, Global.LordaRel.My.Resources.UI.FolderNotExisted)
                Else
                    ErrorProvider.SetError(PathTextBox, String.Empty)
                End If
            Case SelectPathType.SaveFile
                ' GetParentPath gives Nothing for an empty or invalid path, and DirectoryExists
                ' then returns False, so the marker shows.
                If My.Computer.FileSystem.DirectoryExists(GetParentPath(PathTextBox.Text)) = False Then
                    ErrorProvider.SetError(PathTextBox, Global.LordaRel.My.Resources.UI.FolderNotExisted)
                Else
                    ErrorProvider.SetError(PathTextBox, String.Empty)
                End If
            Case SelectPathType.LoadFile
                If My.Computer.FileSystem.FileExists(PathTextBox.Text) = False Then
                    ErrorProvider.SetError(PathTextBox, Global.LordaRel.My.Resources.UI.FileNotExisted)
                Else
                    ErrorProvider.SetError(PathTextBox, String.Empty)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The folder that would hold the file at Path; Nothing when Path is empty or not a valid path,
    ''' which then counts as a folder that does not exist.
    ''' </summary>
    Private Shared Function GetParentPath(ByVal Path As String) As String
        ' Exceptions other than these two propagate to the caller.
        Try
            Return My.Computer.FileSystem.GetParentPath(Path)
        Catch ex As ArgumentException
            Return Nothing
        Catch ex As NotSupportedException
            Return Nothing
        End Try
    End Function

    Public Enum SelectPathType
        Folder
        SaveFile
        LoadFile
    End Enum
End Class
