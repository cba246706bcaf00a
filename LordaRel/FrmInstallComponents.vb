
''' <summary>
''' The overall bar counts each installed component as an even share of the download size.
''' </summary>
Public Class FrmInstallComponents
    Private _InstallingComponentName As String
    Private ReadOnly _ComponentProgress As Integer

    Public Sub New(ByVal DownloadSize As Long, ByVal AllComponentCount As Integer)
        InitializeComponent()
        Me.SetIcon()

        Me.Text = My.Resources.UI.InstallComponents
        Me.AllLabel.Text = My.Resources.UI.AllProgress
        ' ProgressBar.Maximum is an Integer, so a size above Integer.MaxValue throws
        ' OverflowException.
        Me.DownloadProgressBar.Maximum = DownloadSize
        Me.InstallProgressBar.Maximum = AllComponentCount

        ' For example, 1000 bytes and 3 components give a share of 334, so the overall total is
        ' 1000 + 1002 = 2002. The overall bar counts that total in halves (here 1001), so it fits
        ' an Integer for any download size the download bar takes.
        Me._ComponentProgress = Math.Ceiling(DownloadSize / AllComponentCount)
        Me.AllProgressBar.Maximum = (DownloadSize + CLng(_ComponentProgress) * AllComponentCount) \ 2
    End Sub

    Public Property DownloadingSize() As Long
        Get
            Return Me.DownloadProgressBar.Value
        End Get
        Set(ByVal value As Long)
            ' The value must lie between 0 and Maximum, or ProgressBar throws.
            Me.DownloadProgressBar.Value = value
            Me.DownloadLabel.Text = String.Format(My.Resources.UI.DownloadProgress, Extensions.GetFileSizeString(Me.DownloadProgressBar.Value), Extensions.GetFileSizeString(Me.DownloadProgressBar.Maximum))
            Me.SetAllProgress()
        End Set

    End Property

    Public Property InstalledComponentCount As Long
        Get
            Return InstallProgressBar.Value
        End Get
        Set(value As Long)
            Me.InstallProgressBar.Value = value
            Me.InstallLabel.Text = String.Format(My.Resources.UI.InstallProgress, Me._InstallingComponentName, Me.InstallProgressBar.Value, Me.InstallProgressBar.Maximum)
            Me.SetAllProgress()
        End Set
    End Property

    ''' <summary>
    ''' This updates only the label and leaves the overall bar unchanged.
    ''' </summary>
    Public Sub SetInstallingComponentName(ByVal ComponentName As String)
        Me._InstallingComponentName = ComponentName
        Me.InstallLabel.Text = String.Format(My.Resources.UI.InstallProgress, Me._InstallingComponentName, Me.InstallProgressBar.Value, Me.InstallProgressBar.Maximum)
    End Sub

    Private Sub SetAllProgress()
        ' For example, 500 bytes and one component installed give (500 + 334) \ 2 = 417 of 1001.
        AllProgressBar.Value = (DownloadProgressBar.Value + CLng(InstallProgressBar.Value) * Me._ComponentProgress) \ 2
    End Sub
End Class
