' Shows per-application network traffic, refreshed on each timer tick from records fetched through
' the shared service channel. Each tick groups the records by application name into App nodes,
' each holding its FlowData leaves. It also adds a combined group that sums the traffic for each
' executable path. The sorted groups are handed to the tree list view, which asks GetSubItem for
' the text of each node's row. Groups and entries are matched to the previous tree by name or
' path, ignoring case.
Imports Quasavel.IPCCore
Imports System.Windows.Forms

Public Class FrmAppFlowData
    ''' <summary>
    ''' Immutable snapshot of one application group for a single tick. Its rate and total figures
    ''' are computed from its entries rather than stored.
    ''' </summary>
    Private Class App
        Public Sub New(ByVal AppName As String, ByVal FlowDatas As FlowData())
            Me._AppName = AppName
            Me._FlowDatas = FlowDatas
        End Sub

        ''' <summary>
        ''' One executable's traffic within a group, carrying both the last-second figures and the
        ''' cumulative byte counts.
        ''' </summary>
        Public Class FlowData
            Public Sub New(ByVal ExecutablePath As String, ByVal LastSecondUploadBytes As Long, ByVal LastSecondDownloadBytes As Long, ByVal TotalUploadBytes As Long, ByVal TotalDownloadBytes As Long)
                Me._ExecutablePath = ExecutablePath
                Me._LastSecondUploadBytes = LastSecondUploadBytes
                Me._LastSecondDownloadBytes = LastSecondDownloadBytes
                Me._TotalUploadBytes = TotalUploadBytes
                Me._TotalDownloadBytes = TotalDownloadBytes
            End Sub

            Public ReadOnly Property ExecutablePath As String
            Public ReadOnly Property LastSecondUploadBytes As Long
            Public ReadOnly Property LastSecondDownloadBytes As Long
            Public ReadOnly Property TotalUploadBytes As Long
            Public ReadOnly Property TotalDownloadBytes As Long
        End Class

        Public ReadOnly Property AppName As String
        ''' <summary>
        ''' Sums over the entries on every read. An empty group yields 0, and Enumerable.Sum over
        ''' Long throws OverflowException instead of wrapping.
        ''' </summary>
        Public ReadOnly Property LastSecondUploadBytes As Long
            Get
                Return Me._FlowDatas.Sum(Function(Data) Data.LastSecondUploadBytes)
            End Get
        End Property

        Public ReadOnly Property LastSecondDownloadBytes As Long
            Get
                Return Me._FlowDatas.Sum(Function(Data) Data.LastSecondDownloadBytes)
            End Get
        End Property

        Public ReadOnly Property TotalUploadBytes As Long
            Get
                Return Me._FlowDatas.Sum(Function(Data) Data.TotalUploadBytes)
            End Get
        End Property

        Public ReadOnly Property TotalDownloadBytes As Long
            Get
                Return Me._FlowDatas.Sum(Function(Data) Data.TotalDownloadBytes)
            End Get
        End Property

        ''' <summary>
        ''' Already sorted by path when the group is built, so the tree shows children in this
        ''' order.
        ''' </summary>
        Public ReadOnly Property FlowDatas As FlowData()
    End Class

    Public Sub New()
        InitializeComponent()

        Me.SetIcon()
        Me.Text = My.Resources.UI.ApplicationTransfarRate
        Me.NameColumnHeader.Text = My.Resources.UI.AppNameExecutablePath
        Me.FlowColumnHeader.Text = My.Resources.UI.CurrentTransfarRate
        Me.TotalFlowColumnHeader.Text = My.Resources.UI.AllTraffic

        ' The child selector gives an App its FlowDatas and gives everything else Nothing, so the
        ' tree is two levels deep with executables as leaves. The tree starts empty until the
        ' first tick fills it.
        Me.AppFlowListView.SetTreeExtender(New Object() {}, True, Function(Obj) (If(Obj.GetType = GetType(App), CType(Obj, App).FlowDatas, Nothing)),
            AddressOf GetSubItem, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from a fresh snapshot each tick, so the rows reflect only the latest
    ''' service data.
    ''' </summary>
    Private Sub UpdateTimer_Tick(sender As System.Object, e As System.EventArgs) Handles UpdateTimer.Tick
        Dim ServiceChannel As Channel = Channel.GetChannel
        Dim AppFlowData As Channel.AppFlowData() = ServiceChannel.OnGetAppFlowDatas
        Dim AppAndExeDic As New Dictionary(Of String, List(Of App.FlowData))(StringComparer.OrdinalIgnoreCase)
        Dim TotalPathFlowDataDic As New Dictionary(Of String, Long())(StringComparer.OrdinalIgnoreCase)
        For Each Data As Channel.AppFlowData In AppFlowData
            ' A record with a null or empty app name is filed under the localized System label.
            ' Names are compared ignoring case, so "Foo" and "foo" share one group.
            AppAndExeDic.GetOrAdd(If(String.IsNullOrEmpty(Data.AppName), My.Resources.UI.System, Data.AppName), Function(AppName) New List(Of App.FlowData)).Add(
                New App.FlowData(Data.ProcessPath, Data.LastSecondUploadBytes, Data.LastSecondDownloadBytes, Data.UploadBytes, Data.DownloadBytes))

            ' Slots 0 to 3 hold last-second upload, last-second download, total upload and total
            ' download, and the All group reads them back in that order. For example, one path
            ' reported under two apps with uploads of 100 and 50 appears once in All with 150.
            Dim SumData As Long() = TotalPathFlowDataDic.GetOrAdd(Data.ProcessPath, Function(Path) New Long() {0, 0, 0, 0})
            SumData(0) += Data.LastSecondUploadBytes
            SumData(1) += Data.LastSecondDownloadBytes
            SumData(2) += Data.UploadBytes
            SumData(3) += Data.DownloadBytes
        Next
        ' The combined group is added only after the loop, once every record has been added to the
        ' per-path totals. It is kept beside the app groups, so an app named like it keeps its own.
        Dim AllGroup As New KeyValuePair(Of String, List(Of App.FlowData))(My.Resources.UI.All, TotalPathFlowDataDic.Select(Function(Traffic) New App.FlowData(Traffic.Key, Traffic.Value(0), Traffic.Value(1), Traffic.Value(2), Traffic.Value(3))).ToList)
        ' Each group's entry list is copied into an array and sorted before the App is built, so
        ' the App never sees the mutable list.
        Dim AppList As App() = Array.ConvertAll(AppAndExeDic.Concat({AllGroup}).ToArray, Function(Data)
                                                                          Dim FlowDatas As App.FlowData() = Data.Value.ToArray
                                                                          ' Sorts the entries in place by a parallel array of
                                                                          ' their paths. This uses the default string
                                                                          ' comparer, not the case-insensitive one used for
                                                                          ' grouping.
                                                                          Array.Sort(FlowDatas.Select(Function(D) D.ExecutablePath).ToArray, FlowDatas)
                                                                          Return New App(Data.Key, FlowDatas)
                                                                      End Function)
        ' Groups are ordered by upper-cased name through a parallel key array. The localized All
        ' group therefore lands wherever its text sorts, not at a fixed position.
        Array.Sort(AppList.Select(Function(Data) Data.AppName.ToUpper).ToArray, AppList)

        ' The matcher pairs new nodes with old ones by group name or executable path, ignoring
        ' case. Any other node type is never treated as a match.
        Me.AppFlowListView.RebuildTree(AppList, False, Function(NewObj, OldObj)
                                                           Select Case NewObj.GetType
                                                               Case GetType(App)
                                                                   Return CType(NewObj, App).AppName.EqualsOrdinalIgnoreCase(CType(OldObj, App).AppName)
                                                               Case GetType(App.FlowData)
                                                                   Return CType(NewObj, App.FlowData).ExecutablePath.EqualsOrdinalIgnoreCase(CType(OldObj, App.FlowData).ExecutablePath)
                                                           End Select
                                                           Return False
                                                       End Function)

        ' Repaints every virtual row, because the figures change each tick even when the tree's
        ' shape does not.
        Me.AppFlowListView.RedrawItems(0, Me.AppFlowListView.VirtualListSize - 1, True)
    End Sub

    ''' <summary>
    ''' Builds a three-column row for either node type: the name or path, then last-second "upload /
    ''' download", then total "upload / download", with each value formatted by GetFileSizeString.
    ''' </summary>
    Private Shared Function GetSubItem(Obj As Object) As ListViewItem
        Select Case Obj.GetType
            Case GetType(App)
                Dim Data As App = CType(Obj, App)
                Dim Item As New ListViewItem(Data.AppName)
                Item.SubItems.Add(String.Format("{0} / {1}",
                                                GetFileSizeString(Data.LastSecondUploadBytes),
                                                GetFileSizeString(Data.LastSecondDownloadBytes)))

                Item.SubItems.Add(String.Format("{0} / {1}",
                                          GetFileSizeString(Data.TotalUploadBytes),
                                          GetFileSizeString(Data.TotalDownloadBytes)))
                Return Item
            Case GetType(App.FlowData)
                Dim Data As App.FlowData = CType(Obj, App.FlowData)
                Dim Item As New ListViewItem(Data.ExecutablePath)
                Item.SubItems.Add(String.Format("{0} / {1}",
                                                GetFileSizeString(Data.LastSecondUploadBytes),
                                                GetFileSizeString(Data.LastSecondDownloadBytes)))

                Item.SubItems.Add(String.Format("{0} / {1}",
                                          GetFileSizeString(Data.TotalUploadBytes),
                                          GetFileSizeString(Data.TotalDownloadBytes)))
                Return Item
        End Select

        ' Reached only for objects that are neither an App nor a FlowData.
        Throw New ArgumentOutOfRangeException()
    End Function
End Class
