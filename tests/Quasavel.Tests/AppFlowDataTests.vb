Imports System.Windows.Forms
Imports Xunit
Imports LordaRel
Imports Quasavel.IPCCore

Public Class AppFlowDataTests

    Private Shared Function Flow(ByVal AppName As String, ByVal ProcessPath As String, ByVal LastSecondUpload As Long, ByVal Upload As Long) As Channel.AppFlowData
        Return New Channel.AppFlowData With {.AppName = AppName, .ProcessPath = ProcessPath, .LastSecondUploadBytes = LastSecondUpload,
            .LastSecondDownloadBytes = LastSecondUpload * 2, .UploadBytes = Upload, .DownloadBytes = Upload * 2}
    End Function

    Private Shared Function Row(ByVal Name As String, ByVal LastSecondUpload As Long, ByVal Upload As Long) As String
        Return String.Format("{0}|{1} / {2}|{3} / {4}", Name, GetFileSizeString(LastSecondUpload), GetFileSizeString(LastSecondUpload * 2),
                             GetFileSizeString(Upload), GetFileSizeString(Upload * 2))
    End Function

    <Fact>
    Public Sub FrmAppFlowDataGroupsTrafficByAppAndTotalsEachExecutableUnderAll()
        Const Editor As String = "Q:\$Apps\TextPad\TextPad.exe", Spell As String = "Q:\$Apps\TextPad\Spell.exe", Ntpd As String = "/usr/sbin/ntpd"
        ' App names group ignoring case; no name is System; the editor is reported under two apps.
        Dim Answers As New ServiceAnswers With {.FlowDatas = {
            Flow("TextPad", Editor, 100, 1000), Flow("textpad", Spell, 10, 100), Flow(Nothing, Ntpd, 1, 2048), Flow("PhotoView", Editor, 50, 500)}}
        Using Service As New ServiceDomain(Answers), Form As New FrmAppFlowData
            Dim Rows As ListView = CType(Form.Controls.Find("AppFlowListView", True).Single, ListView)
            ServiceDomain.ShowUntil(Form, Function() Rows.VirtualListSize > 0)

            Dim Groups As New Dictionary(Of String, String())(StringComparer.Ordinal) From {
                {LordaRel.My.Resources.UI.All, {Row(LordaRel.My.Resources.UI.All, 161, 3648), Row(Ntpd, 1, 2048), Row(Spell, 10, 100), Row(Editor, 150, 1500)}},
                {"PhotoView", {Row("PhotoView", 50, 500), Row(Editor, 50, 500)}},
                {LordaRel.My.Resources.UI.System, {Row(LordaRel.My.Resources.UI.System, 1, 2048), Row(Ntpd, 1, 2048)}},
                {"TextPad", {Row("TextPad", 110, 1100), Row(Spell, 10, 100), Row(Editor, 100, 1000)}}}
            Dim Expected As String() = Groups.OrderBy(Function(Group) Group.Key.ToUpper).SelectMany(Function(Group) Group.Value).ToArray
            Assert.Equal(Expected, Enumerable.Range(0, Rows.VirtualListSize).Select(Function(Index) String.Join("|", Rows.Items(Index).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(SubItem) SubItem.Text))))
        End Using
    End Sub

    <Fact>
    Public Sub AnAppNamedLikeTheCombinedGroupKeepsItsOwnGroup()
        Const Editor As String = "Q:\$Apps\TextPad\TextPad.exe"
        Dim Named As String = LordaRel.My.Resources.UI.All.ToLower
        Using Service As New ServiceDomain(New ServiceAnswers With {.FlowDatas = {Flow(Named, Editor, 100, 1000)}}), Form As New FrmAppFlowData
            Dim Rows As ListView = CType(Form.Controls.Find("AppFlowListView", True).Single, ListView)
            ' One refresh on the test's thread, where a failure reaches the test.
            Invoke(Form, "UpdateTimer_Tick", Form, EventArgs.Empty)
            ServiceDomain.ShowUntil(Form, Function() Rows.VirtualListSize > 0)

            Dim Expected As String() = {Row(LordaRel.My.Resources.UI.All, 100, 1000), Row(Editor, 100, 1000), Row(Named, 100, 1000), Row(Editor, 100, 1000)}
            Assert.Equal(Expected.OrderBy(Function(Text) Text, StringComparer.Ordinal), Enumerable.Range(0, Rows.VirtualListSize).Select(Function(Index) String.Join("|", Rows.Items(Index).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(SubItem) SubItem.Text))).OrderBy(Function(Text) Text, StringComparer.Ordinal))
        End Using
    End Sub
End Class
