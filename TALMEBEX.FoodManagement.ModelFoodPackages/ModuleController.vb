' Sets up the model food packages module when its controller runs. It first registers entity
' translators built from the current login's identifiers, then runs the menu, tool strip and view
' steps in a fixed order. Three event-broker subscriptions open the package, verification-results
' and participant-profile views in the main workspace when their topics fire, and detach each
' shown view from the work item's smart parts afterward. Translator registration needs the login
' and entity translator services to be present in the work item's services.
Imports ccs = TALMEBEX.CacheConfig.Controller.Interface
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports Microsoft.Practices.CompositeUI.Services

Imports System.Drawing
Imports System.Windows.Forms

Imports fmv = TALMEBEX.FoodManagement.FMModule.Views

Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.Services

Imports TALMEBEX.LoginController.Interface.Services

Public Class ModuleController
    Inherits WorkItemController

    ''' <summary>
    ''' Services are added first so the translators exist before any later step or event handler
    ''' needs them.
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
    ''' Runs on the user interface thread when the nodeModelFoodPackage topic is published; the
    ''' sender and arguments are not used.
    ''' </summary>
    <EventSubscription("nodeModelFoodPackage", ThreadOption.UserInterface)>
    Public Sub OnShowModelFoodPackage(sender As Object, e As EventArgs)

        ' Shows the view in the workspace registered as MainWorkspace, then removes it from the
        ' work item's SmartParts so the work item no longer holds it as a smart part.
        Dim view = ShowViewInWorkspace(Of ModelFoodPackageView)("MainWorkspace")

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

        ' Any failure while showing the view is rethrown as an ArgumentException that carries only
        ' the original message.
        Try

            Dim view = ShowViewInWorkspace(Of PackageParticipantProfiles)("MainWorkspace")
            WorkItem.SmartParts.Remove(view)

        Catch ex As Exception
            Throw New ArgumentException(ex.Message)
        End Try


    End Sub
#End Region


#End Region

#Region "Helper Methods"

    Private Sub RegisterEntityTranslators()


        ' Passing True makes the lookup throw when the service is not registered, instead of
        ' returning Nothing.
        Dim loginService As ILoginService = WorkItem.Services.Get(Of ILoginService)(True)

        ' The identifiers and the user-name map are read once per Run and passed into each
        ' translator's constructor below.
        Dim stfpID As Guid = loginService.GetStfpID
        Dim sessionID As Guid = loginService.GetSessionID
        Dim userNames As Dictionary(Of Guid, String) = loginService.GetUserNames

        Dim translatorService As IEntityTranslatorService = WorkItem.Services.Get(Of IEntityTranslatorService)(True)

        ' Dataset translators take only the session ID, while the other translators take the stfp
        ' ID and the user-name map.
        translatorService.RegisterEntityTranslator(New EntityTranslators.ModelDatsetTranslator(sessionID))
        translatorService.RegisterEntityTranslator(New EntityTranslators.ModelRxTranslator(stfpID, userNames))
        translatorService.RegisterEntityTranslator(New EntityTranslators.ModProdContainerTranslator(stfpID, userNames))
        translatorService.RegisterEntityTranslator(New EntityTranslators.ModRXPartProfileTranslator(stfpID, userNames))
        translatorService.RegisterEntityTranslator(New EntityTranslators.ParticipantProfileTranslator(stfpID, userNames))
        translatorService.RegisterEntityTranslator(New EntityTranslators.ProdContainerModelTranslator(stfpID, userNames))
        translatorService.RegisterEntityTranslator(New EntityTranslators.FIRebateRateModelTranslator(stfpID, userNames))
        translatorService.RegisterEntityTranslator(New EntityTranslators.DetailProductModelTranslator(stfpID, userNames))
        translatorService.RegisterEntityTranslator(New EntityTranslators.UPCRebateRateModelTranslator(stfpID, userNames))

        translatorService.RegisterEntityTranslator(New EntityTranslators.FoodRulePartProfileTranslator(stfpID, userNames))
        translatorService.RegisterEntityTranslator(New EntityTranslators.FoodRuleProdTranslator(stfpID, userNames))
        translatorService.RegisterEntityTranslator(New EntityTranslators.FoodRulesDatasetTranslator(sessionID))
        translatorService.RegisterEntityTranslator(New EntityTranslators.FoodRuleTranslator(stfpID, userNames))

        translatorService.RegisterEntityTranslator(New EntityTranslators.ProductCategoryTranslator(stfpID, userNames))

    End Sub

#End Region

End Class
