Imports System.IO
Imports System.Threading
Imports Xunit
Imports Quasavel.IPCCore
Imports Quasavel.Shell.Extension

''' <summary>
''' The shell extension's ChannelHelper against the service stand-in (stubs/QuasavelService), which
''' each test starts as its own process at an endpoint of its own.
''' </summary>
Public Class ChannelTests
    Private Shared ReadOnly HomeRootId As New Guid("8e3fb977-6a8d-4192-af6f-a4f246097bbf")
    Private Shared ReadOnly DocumentsId As New Guid("838014b0-673f-42c4-adbf-5f9300c11b68")

    <Fact>
    Public Sub SharingListComesBackThroughTheFilledList()
        Using Service As New StandIn
            Dim Report As String = Directory.CreateDirectory(Path.Combine(Service.Root, "Report")).FullName
            Assert.Equal(Channel.SetNewSharingEventArgs.ResultType.Success, ChannelHelper.NewSharing({Report}, {New Object() {DocumentsId, "demo", "Home"}}))

            Dim Infos As ChannelHelper.RemovableSharingPathInfo() = ChannelHelper.SharingList({Service.Root})

            Assert.Equal({"Home/Camera/Pictures", "Home/Documents/Report"}, Infos.Select(Function(Info) Info.SharePath).OrderBy(Function(SharePath) SharePath).ToArray)
            Dim Shared1 As ChannelHelper.RemovableSharingPathInfo = Infos.Single(Function(Info) Info.Path = Report)
            Assert.Equal("demo", Shared1.UserName)
            Assert.Equal("Home", Shared1.Space)
            Assert.True(Shared1.Removable)
            ' The seeded sharing lies in a physical folder.
            Assert.False(Infos.Single(Function(Info) Info.Path <> Report).Removable)
        End Using
    End Sub

    <Fact>
    Public Sub RenamingANewFolderToATakenNameIsARepeat()
        Using Service As New StandIn
            Dim NewFolderId As Guid
            Assert.Equal(Channel.CreateNewFolderEventArgs.ResultType.Success, ChannelHelper.CreateNewFolder("demo", "Home", HomeRootId, "Drafts", NewFolderId))
            Assert.NotEqual(Guid.Empty, NewFolderId)

            Assert.Equal(Channel.CreateNewFolderEventArgs.ResultType.FolderNameReapet, ChannelHelper.RenameFolder("demo", "Home", NewFolderId, "documents"))
            ' The id is the new folder's: a free name is accepted for it.
            Assert.Equal(Channel.CreateNewFolderEventArgs.ResultType.Success, ChannelHelper.RenameFolder("demo", "Home", NewFolderId, "Drafts 2"))
        End Using
    End Sub

    <Fact>
    Public Sub AStaleChannelIsRetriedAndNoServiceGivesTheDisconnectedMessage()
        Using First As New StandIn
            ChannelHelper.SharingList({First.Root})
        End Using
        ' The helper's channel still points at the stopped service; its retry finds the new one.
        Using Second As New StandIn
            Assert.Single(ChannelHelper.SharingList({Second.Root}))
        End Using

        Dim ex As Exception = Assert.Throws(Of Exception)(Function() ChannelHelper.SharingList({Path.GetTempPath}))
        Assert.Equal(Global.Quasavel.Shell.Extension.My.Resources.ShellExtension.QuasavelLiveDisconnected, ex.Message)
    End Sub
End Class
