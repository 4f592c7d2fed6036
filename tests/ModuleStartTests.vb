Imports TALMEBEX.FoodManagement.ModelFoodPackages

''' <summary>The module started by the example host, as a user opens its main screen.</summary>
Public Class ModuleStartTests

    <Fact>
    Public Sub NodeOpensTheScreenInMainWorkspaceOnTheFirstCurrentPackage()
        Ui.Run(Sub()
                   Using answers As New MessageBoxAnswerer("OK"), host As New Shell.ShellForm()
                       host.Show()
                       Application.DoEvents()
                       host.Tree.SelectedNode = host.Tree.Nodes.Find("nodeModelFoodPackage", True).Single()
                       Application.DoEvents()

                       Dim view As ModelFoodPackageView = host.Workspace.Controls.OfType(Of ModelFoodPackageView)().Single()
                       Assert.True(view.Visible)
                       ' Current packages (EndDt today or later) ordered by name: "Child Extra Milk" comes first.
                       Assert.Equal(New Guid("a0000000-0000-0000-0000-000000000003"), view.CurrentBoundItem.ID)
                       Assert.Equal("Child Extra Milk", view.CurrentBoundItem.Name)
                       Assert.Empty(answers.Answered)
                       host.Close()
                   End Using
               End Sub)
    End Sub

End Class
