Imports ccs = TALMEBEX.CacheConfig.Controller.Interface
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports Microsoft.Practices.CompositeUI.Services

Imports System.Drawing
Imports System.Windows.Forms

Imports fmv = TALMEBEX.FoodManagement.FMModule.Views

Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.Services

Imports TALMEBEX.LoginController.Interface.Services

''' <summary>
''' Controller of this module's work item. It shows the module's screens in "MainWorkspace" when the
''' matching menu node events are published.
''' </summary>
Public Class ModuleController
    Inherits WorkItemController

    ''' <summary>
    ''' Called once by ModuleInitializer.Load, right after the controlled work item is created.
    ''' </summary>
    Public Overrides Sub Run()

        AddServices()

        ExtendMenu()

        ExtendToolStrip()

        AddViews()

    End Sub

    Private Sub AddServices()
        RegisterEntityTranslators()
    End Sub

    Private Sub ExtendMenu()

    End Sub

    Private Sub ExtendToolStrip()

    End Sub

    Private Sub AddViews()

    End Sub

#Region " Command Handlers "

#Region " Model Food Packages "
    ''' <summary>
    ''' The topic string must match the publisher's name exactly. UserInterface runs the handler on
    ''' the UI thread, which creating and showing controls needs.
    ''' </summary>
    <EventSubscription("nodeModelFoodPackage", ThreadOption.UserInterface)>
    Public Sub OnShowModelFoodPackage(sender As Object, e As EventArgs)

        Dim view = ShowViewInWorkspace(Of ModelFoodPackageView)("MainWorkspace")

        ' Each click builds a new view. Once it is shown, the view is taken out of SmartParts, so
        ' the work item does not keep views already opened.
        WorkItem.SmartParts.Remove(view)

    End Sub
#End Region

#Region " Verification Results "
    <EventSubscription("nodeVerificationResults", ThreadOption.UserInterface)>
    Public Sub OnShowVerificationResults(sender As Object, e As EventArgs)

        Dim view = ShowViewInWorkspace(Of VerificationResultsView)("MainWorkspace")

        WorkItem.SmartParts.Remove(view)

    End Sub
#End Region

#Region " Package Participant Profiles "
    <EventSubscription("nodePackageParticipantProfiles", ThreadOption.UserInterface)>
    Public Sub OnShowPackageParticipantProfiles(sender As Object, e As EventArgs)

        Try

            Dim view = ShowViewInWorkspace(Of PackageParticipantProfiles)("MainWorkspace")
            WorkItem.SmartParts.Remove(view)

        Catch ex As Exception
            ' Callers see any failure here as an ArgumentException that carries only the original
            ' message.
            Throw New ArgumentException(ex.Message)
        End Try


    End Sub
#End Region


#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Get(Of T)(True) throws if the login or translator service is not registered. The Guids are
    ''' copied by value, so translators keep the IDs read at this moment.
    ''' </summary>
    Private Sub RegisterEntityTranslators()


        Dim ls As ILoginService = WorkItem.Services.Get(Of ILoginService)(True)

        Dim stfpGuid As Guid = ls.GetStfpID
        Dim sessGuid As Guid = ls.GetSessionID
        Dim usNames As Dictionary(Of Guid, String) = ls.GetUserNames

        Dim ts As IEntityTranslatorService = WorkItem.Services.Get(Of IEntityTranslatorService)(True)

        ' Dataset translators take only the session ID. All the others take the staff ID and the
        ' user-name map.
        ts.RegisterEntityTranslator(New EntityTranslators.ModelDatsetTranslator(sessGuid))
        ts.RegisterEntityTranslator(New EntityTranslators.ModelRxTranslator(stfpGuid, usNames))
        ts.RegisterEntityTranslator(New EntityTranslators.ModProdContainerTranslator(stfpGuid, usNames))
        ts.RegisterEntityTranslator(New EntityTranslators.ModRXPartProfileTranslator(stfpGuid, usNames))
        ts.RegisterEntityTranslator(New EntityTranslators.ParticipantProfileTranslator(stfpGuid, usNames))
        ts.RegisterEntityTranslator(New EntityTranslators.ProdContainerModelTranslator(stfpGuid, usNames))
        ts.RegisterEntityTranslator(New EntityTranslators.FIRebateRateModelTranslator(stfpGuid, usNames))
        ts.RegisterEntityTranslator(New EntityTranslators.DetailProductModelTranslator(stfpGuid, usNames))
        ts.RegisterEntityTranslator(New EntityTranslators.UPCRebateRateModelTranslator(stfpGuid, usNames))

        ts.RegisterEntityTranslator(New EntityTranslators.FoodRulePartProfileTranslator(stfpGuid, usNames))
        ts.RegisterEntityTranslator(New EntityTranslators.FoodRuleProdTranslator(stfpGuid, usNames))
        ts.RegisterEntityTranslator(New EntityTranslators.FoodRulesDatasetTranslator(sessGuid))
        ts.RegisterEntityTranslator(New EntityTranslators.FoodRuleTranslator(stfpGuid, usNames))

        ts.RegisterEntityTranslator(New EntityTranslators.ProductCategoryTranslator(stfpGuid, usNames))

    End Sub

#End Region

End Class
