' Example host: stands in for the host shell that loads the module. It builds the root work item,
' registers the stand-in services of stubs/, loads the module as a host loads one, and gives it a tree
' of its screens, the "MainWorkspace", a tool strip, a status line and a messages list.
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities

Public Class ShellForm
    Inherits Form

    Private Shared ReadOnly ModuleNodes As String() = {"nodeModelFoodPackage", "nodeVerificationResults", "nodePackageParticipantProfiles"}

    Public ReadOnly RootWorkItem As New WorkItem()
    Public ReadOnly Tree As New TreeView With {.Dock = DockStyle.Left, .Width = 200, .HideSelection = False}
    Public ReadOnly Workspace As New Panel With {.Dock = DockStyle.Fill}
    Public ReadOnly Tools As New ToolStrip With {.Dock = DockStyle.Top}
    Public ReadOnly Status As New StatusStrip
    Public ReadOnly StatusLine As New ToolStripStatusLabel("Ready")
    Public ReadOnly Messages As New ListBox With {.Dock = DockStyle.Bottom, .Height = 90}

    Public Sub New()
        Text = "Food Management"
        ClientSize = New Size(1100, 720)
        Status.Items.Add(StatusLine)
        Controls.AddRange(New Control() {Workspace, Messages, Tree, Tools, Status})
        Dim root As TreeNode = Tree.Nodes.Add("nodeFoodManagement", "Model Food Packages")
        root.Nodes.Add("nodeModelFoodPackage", "Model Food Package")
        root.Nodes.Add("nodeVerificationResults", "Verification Results")
        root.Nodes.Add("nodePackageParticipantProfiles", "Package Participant Profiles")
        root.Expand()
        AddHandler Tree.BeforeSelect, AddressOf OnBeforeSelect
        AddHandler Tree.AfterSelect, Sub(sender, e) RootWorkItem.EventTopics(e.Node.Name).Fire(Me, System.EventArgs.Empty, Nothing, PublicationScope.Global)

        HostServices.Register(RootWorkItem)
        RootWorkItem.Services.Add(Of ToolStrip)(Tools)
        RootWorkItem.Workspaces.Add(New Workspace(Workspace), "MainWorkspace")
        RootWorkItem.BuildUp(Me)
        RootWorkItem.BuildNew(Of TALMEBEX.FoodManagement.ModelFoodPackages.ModuleInitializer)().Load()
    End Sub

    ''' <summary>Asks the open screen to close before another node is selected; its answer may keep it.</summary>
    Private Sub OnBeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs)
        If Tree.SelectedNode Is Nothing Then Return
        If ModuleNodes.Contains(e.Node.Name) Then
            RootWorkItem.EventTopics("Model Package Node Selected").Fire(Me, System.EventArgs.Empty, Nothing, PublicationScope.Global)
        End If
        e.Cancel = Not AskToClose("Close")
    End Sub

    Private Function AskToClose(ByVal topic As String) As Boolean
        Dim answer As New EventArgs(Of Boolean)(True)
        RootWorkItem.EventTopics(topic).Fire(Me, answer, Nothing, PublicationScope.Global)
        Return answer.Data
    End Function

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        e.Cancel = Not AskToClose("CloseYourView")
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>Selects the named node as a user would, once the publisher's own event has run; a name
    ''' with no node here (another module's screen) is left alone.</summary>
    <EventSubscription("Select Treenode By Name", ThreadOption.UserInterface)>
    Public Sub OnSelectTreenodeByName(ByVal sender As Object, ByVal e As EventArgs(Of String))
        Dim found As TreeNode() = Tree.Nodes.Find(e.Data, True)
        If found.Length = 0 Then Return
        BeginInvoke(New MethodInvoker(Sub() Tree.SelectedNode = found(0)))
    End Sub

    <EventSubscription("StatusUpdate", ThreadOption.UserInterface)>
    Public Sub OnStatusUpdate(ByVal sender As Object, ByVal e As EventArgs(Of String))
        StatusLine.Text = e.Data
        Status.Refresh()
    End Sub

    <EventSubscription("ShowMessages", ThreadOption.UserInterface)>
    Public Sub OnShowMessages(ByVal sender As Object, ByVal e As EventArgs(Of ClientList(Of cErrorMessage)))
        Messages.Items.Clear()
        For Each message As cErrorMessage In e.Data
            Messages.Items.Add(message.PublicErrorDc)
        Next
    End Sub
End Class

Public Module Program
    <STAThread()>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New ShellForm())
    End Sub
End Module
