' Presents the verification results for the food model packages and keeps the model dataset shared
' with the other wizard views. The dataset lives in WorkItem.State under "ModelDatasetEntity",
' together with "NavigatorPositions" and "VerificationWasRequested". OnViewReady loads those keys,
' or fetches the dataset from the food management service when no other view has stored it, and
' then fills in readable error descriptions. Every translation between service objects and client
' entities is wrapped by RegisterTranslators and RemoveTranslators. Leaving the view goes through
' CheckAndSave, which may prompt to save and then either keeps or clears the shared state. The
' GoTo methods store an ID in root WorkItem state and raise SelectTreeNodeByName to switch
' screens.
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.HelperClasses
Imports TALMEBEX.FoodManagementProxyService
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.SystemParameterController.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports System.Collections.Generic
Imports TALMEBEX.CacheConfigController.Interface.Services
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Public Class VerificationResultsViewPresenter : Inherits Presenter(Of IVerificationResultsView)

#Region " Attributes "

    ''' <summary>
    ''' Client-side dataset shared with other views through the "ModelDatasetEntity" state key; Save
    ''' replaces it with the reloaded copy.
    ''' </summary>
    Private _modelDatasetEntity As cModelDatsetEntity
    Private _foodManagementService As IFoodManagementProxyService
    Private _translator As IEntityTranslatorService
    ''' <summary>
    ''' Set by the "Model Package Node Selected" event, then read and cleared by CheckAndSave, so it
    ''' affects only the next leave attempt.
    ''' </summary>
    Private _modelModuleSelected As Boolean
    ''' <summary>
    ''' Navigator position restored from the first element of "NavigatorPositions" and written back
    ''' by WriteStateVariables.
    ''' </summary>
    Private _recPosModelRx As Integer = 0
    Private _systemParmService As SystemParameterController.Interface.Services.ISystemParameterService
    Private _cacheConfigService As CacheConfigController.Interface.Services.ICacheConfigService

    ''' <summary>
    ''' False when the dataset was freshly loaded or the state key is absent; otherwise the stored
    ''' Boolean.
    ''' </summary>
    Private _verificationWasRequested As Boolean

#End Region

#Region " Constructors "

    ''' <summary>
    ''' CompositeUI injects these two services here, while the system parameter and cache config
    ''' services arrive later through property injection, so those cannot be used inside the
    ''' constructor.
    ''' </summary>
    Public Sub New(<ServiceDependency()> ByVal foodmanagementService As IFoodManagementProxyService, _
                   <ServiceDependency()> ByVal translator As IEntityTranslatorService)

        _translator = translator
        _foodManagementService = foodmanagementService

    End Sub

#End Region

#Region "Services"

    <ServiceDependency()> _
    Public WriteOnly Property SystemParmService() As ISystemParameterService
        Set(ByVal value As ISystemParameterService)
            _systemParmService = value
        End Set
    End Property

    <ServiceDependency()> _
    Public WriteOnly Property CacheConfigService() As ICacheConfigService
        Set(ByVal value As ICacheConfigService)
            _cacheConfigService = value
        End Set
    End Property

#End Region

#Region "Properties"

    Public ReadOnly Property Data() As cModelDatsetEntity
        Get
            Return _modelDatasetEntity
        End Get
    End Property

    Friend ReadOnly Property VerificationWasRequested() As Boolean
        Get
            Return _verificationWasRequested
        End Get
    End Property

    ''' <summary>
    ''' Queried from the system parameter service on every read, with nothing cached; GoToContainer
    ''' compares it with "EBT".
    ''' </summary>
    Public ReadOnly Property StateFoodDeliveryType() As String
        Get
            Return Me._systemParmService.GetSystemParameter("System.FoodBenefitDeliveryMethod").CharacterValue
        End Get
    End Property

    ''' <summary>
    ''' Like the other parameter properties, this asks the service again on each access.
    ''' </summary>
    Public ReadOnly Property MaxFILinesToPrint() As Integer
        Get
            Return Me._systemParmService.GetSystemParameter("FI.LinestoPrintonFIMaxNumber").IntegerValue.Value
        End Get
    End Property

    Public ReadOnly Property MaxParticipantFIsPerMonth() As Integer
        Get
            Return Me._systemParmService.GetSystemParameter("FI.MaxNumberofParticipantFISsPerMonth").IntegerValue.Value
        End Get
    End Property

#Region " RecPosModelRx "

    Friend Property RecPosModelRx() As Integer
        Get
            Return _recPosModelRx
        End Get
        Set(ByVal value As Integer)
            _recPosModelRx = value
        End Set
    End Property

#End Region

#End Region

#Region "Events"

    ''' <summary>
    ''' Published with global scope; the string argument names the tree node to select.
    ''' </summary>
    <EventPublication("Select Treenode By Name", PublicationScope.Global)> Public Event SelectTreeNodeByName As EventHandler(Of EventArgs(Of String))

#End Region

#Region " Overridden Methods "

    ''' <summary>
    ''' GetStateVariables must run before GetErrorMessagesForCodes, because Data stays Nothing until
    ''' _modelDatasetEntity has been set.
    ''' </summary>
    Public Overrides Sub OnViewReady()

        MyBase.OnViewReady()
        MyBase.AddSaveTask("Save", "&Save")

        ' get state variables
        GetStateVariables()

        GetErrorMessagesForCodes(Me.Data.ValidationResults)

    End Sub

    ' save button has been clicked
    Protected Overrides Function Save() As Boolean

        ' Storing the entity before the service call keeps state pointing at the edited dataset if
        ' the save throws.
        WorkItem.State.Item("ModelDatasetEntity") = Me._modelDatasetEntity

        DisplayStatus("Saving Model Packages...")

        ' The translators are registered only around the two translations and are removed
        ' afterwards, even when a service call fails.
        Dim translators As List(Of IEntityTranslator) = RegisterTranslators()
        Try
            ' Sends the translated dataset to the service, then reloads the whole dataset so the
            ' presenter holds what the service now returns.
            _foodManagementService.SaveModels(_translator.Translate(Of TALMEBEX.Services.FoodManagement.BusinessObjects.ModelDatsetEntity)(Me._modelDatasetEntity))
            Me._modelDatasetEntity = _translator.Translate(Of cModelDatsetEntity)(_foodManagementService.GetModels)
        Finally
            RemoveTranslators(translators)
        End Try


        ' Forces a refresh of the ModelRx container category combobox.
        Me._cacheConfigService.UpdateFoodRule()

        ' Stored again because the reload put a new object in _modelDatasetEntity.
        WorkItem.State.Item("ModelDatasetEntity") = Me._modelDatasetEntity

        DisplayStatus("Ready")

        ' A failed service call propagates as an exception, so this path only reports success.
        Return True

    End Function

#End Region

#Region "Private calling functions"

    ''' <summary>
    ''' Decides whether the user may leave. When the model package node was the destination, there
    ''' is no prompt and only the position is kept. Otherwise, unsaved changes bring up
    ''' Yes/No/Cancel: Yes saves, No discards, and Cancel reselects this view's node and returns
    ''' False. After a successful leave elsewhere the state keys are removed, so the next visit
    ''' reloads from the service.
    ''' </summary>
    Protected Function CheckAndSave() As Boolean

        Dim SaveCompleted As Boolean = True
        WorkItem.State.Item("ModelDatasetEntity") = Me._modelDatasetEntity

        If Not _modelModuleSelected Then

            If Me._modelDatasetEntity.CheckIfSaveNeeded Then
                ' The prompt text comes from error message 9041 of the error message service.
                Dim saveMessage As Windows.Forms.DialogResult = Windows.Forms.MessageBox.Show(WorkItem.Services.Get(Of IErrorMessageService)(True).GetErrorMessage(9041).PublicErrorDc, _
                                                                                            "Save Confirmation", _
                                                                                            Windows.Forms.MessageBoxButtons.YesNoCancel, _
                                                                                            Windows.Forms.MessageBoxIcon.Question)

                Select Case saveMessage

                    Case Windows.Forms.DialogResult.Yes
                        SaveCompleted = Save()

                    Case Windows.Forms.DialogResult.No
                        SaveCompleted = True

                    Case Windows.Forms.DialogResult.Cancel
                        Dim selectName As New EventArgs(Of String)()
                        selectName.Data = "nodeVerificationResults"
                        ' Reselecting this view's own tree node undoes the navigation the user
                        ' began.
                        RaiseEvent SelectTreeNodeByName(Me, selectName)
                        SaveCompleted = False


                End Select


            Else
                SaveCompleted = True
            End If
        End If

        If SaveCompleted Then
            ' The model package view picks up the dataset still in state and the saved position;
            ' any other destination drops all three keys.
            If Me._modelModuleSelected Then
                WriteStateVariables()
            Else
                WorkItem.State.Remove("ModelDatasetEntity")
                WorkItem.State.Remove("NavigatorPositions")
                WorkItem.State.Remove("VerificationWasRequested")

            End If
        End If
        ' Reset on every call, whatever the outcome, so a stale selection does not skip the prompt
        ' later.
        _modelModuleSelected = False

        Return SaveCompleted
    End Function

#End Region

#Region "On Close View"

    ''' <summary>
    ''' Closes the view and removes its save task, then disposes the view when it supports
    ''' IDisposable, and finally disposes the presenter.
    ''' </summary>
    Public Sub OnCloseView()
        MyBase.CloseView()
        MyBase.RemoveSaveTask()

        If TypeOf (View) Is IDisposable Then
            DirectCast(View, IDisposable).Dispose()
        End If

        Dispose()
    End Sub

    'event handler
    Private Sub CloseMyView(ByVal e As EventArgs(Of Boolean))

        ' check if ok to leave this screen - if not, fire go to event corresponding to the screen where the id is
        e.Data = CheckAndSave()

        If e.Data Then
            OnCloseView()
        End If

    End Sub

#End Region

#Region "Events Subscribed"

    ' this event handler is fired when a view or user control requires to leave
    <EventSubscription("Model Package Node Selected", Thread:=ThreadOption.UserInterface)> Public Sub SetModelPackageModuleSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        _modelModuleSelected = True
    End Sub

    ''' <summary>
    ''' "CloseYourView" and "Close" are both routed to the same CloseMyView logic.
    ''' </summary>
    <EventSubscription("CloseYourView", Thread:=ThreadOption.UserInterface)> Public Sub OnCloseMyView(ByVal sender As Object, ByVal e As EventArgs(Of Boolean))
        CloseMyView(e)
    End Sub

    'Handle the event where a view or user control is closing
    <EventSubscription("Close", Thread:=ThreadOption.UserInterface)> Public Sub OnClose(ByVal sender As Object, ByVal e As EventArgs(Of Boolean))
        CloseMyView(e)
    End Sub

#End Region

#Region "Private functions"

    ''' <summary>
    ''' Restores presenter fields from shared WorkItem state, loading the dataset from the service
    ''' only on first entry.
    ''' </summary>
    Private Sub GetStateVariables()

        ' get model datset entity
        Dim modelDatasetEntityState As Object = WorkItem.State.Item("ModelDatasetEntity")
        ' Nothing here means no view has stored a dataset yet, so it is fetched and published to
        ' state for the later views.
        If modelDatasetEntityState Is Nothing Then
            ' if ModelDatasetEntity is nothing then this is the first page of the wizard
            Dim datasetEntity As TALMEBEX.Services.FoodManagement.BusinessObjects.ModelDatsetEntity = _foodManagementService.GetModels

            ' The translators are needed only for the translation itself, so they are removed
            ' right after it.
            Dim translators As List(Of IEntityTranslator) = RegisterTranslators()
            _modelDatasetEntity = _translator.Translate(Of cModelDatsetEntity)(datasetEntity)
            RemoveTranslators(translators)

            Me.WorkItem.State.Item("ModelDatasetEntity") = Me._modelDatasetEntity
            _verificationWasRequested = False
        Else
            _modelDatasetEntity = DirectCast(modelDatasetEntityState, cModelDatsetEntity)
        End If

        ' get the selected positions
        Dim navigatorPositionsObject As Object = WorkItem.State.Item("NavigatorPositions")
        If Not navigatorPositionsObject Is Nothing Then
            Dim navigatorPositions As List(Of Integer) = DirectCast(navigatorPositionsObject, List(Of Integer))
            ' Only the first element is read, matching the one-element list written by
            ' WriteStateVariables.
            Me._recPosModelRx = navigatorPositions(0)
        End If

        Dim verificationWasRequestedObject As Object = WorkItem.State.Item("VerificationWasRequested")


        If verificationWasRequestedObject Is Nothing Then
            _verificationWasRequested = False
        Else
            ' Unboxes the Boolean stored under "VerificationWasRequested".
            _verificationWasRequested = CType(verificationWasRequestedObject, Boolean)
        End If

    End Sub

    ''' <summary>
    ''' Stores the position as a one-element list; for example, position 3 is stored as {3} and read
    ''' back by GetStateVariables as navigatorPositions(0) = 3.
    ''' </summary>
    Private Sub WriteStateVariables()

        Dim navigatorPositions As New List(Of Integer)
        navigatorPositions.Add(Me._recPosModelRx)
        WorkItem.State.Item("NavigatorPositions") = navigatorPositions

    End Sub


    ''' <summary>
    ''' Walks every model's validation results and replaces positive error numbers with message text
    ''' from the error message service. Errors numbered 0 or below keep their existing Description.
    ''' </summary>
    Private Sub GetErrorMessagesForCodes(ByRef models As ClientList(Of ModelVerifyResults))
        Dim errorMessageService As IErrorMessageService = WorkItem.Services.Get(Of IErrorMessageService)(True)

#Region "get error message for every model error"

        For Each model As ModelVerifyResults In models
            For Each modelError As ModelError In model.ModelErrors
                If modelError.ErrorNumber > 0 Then
                    Dim errorInfo As ErrorMessageController.Interface.BusinessEntities.cErrorMessage
                    errorInfo = errorMessageService.GetErrorMessage(modelError.ErrorNumber)
                    ' The error's Parameters fill the format placeholders in the message text
                    ' before it becomes the description.
                    errorInfo.PublicErrorDc = String.Format(errorInfo.PublicErrorDc, modelError.Parameters)
                    modelError.Description = errorInfo.PublicErrorDc
                End If
            Next


            'from old verification results form
            For Each profError As ProfileError In model.ProfileErrors
                If profError.ErrorNumber > 0 Then
                    Dim errorInfo As ErrorMessageController.Interface.BusinessEntities.cErrorMessage
                    errorInfo = errorMessageService.GetErrorMessage(profError.ErrorNumber)
                    ' Profile-level messages are copied as they are, unlike model errors and
                    ' profile error items, whose Parameters are formatted in.
                    profError.Description = errorInfo.PublicErrorDc
                End If

                For Each profErrorItem As ProfileErrorItem In profError.ProfileErrorItems
                    ' Only positive error numbers are looked up, the same test used for the other
                    ' two error kinds.
                    Select Case profErrorItem.ErrorNumber
                        Case Is > 0
                            Dim itemErrorInfo As ErrorMessageController.Interface.BusinessEntities.cErrorMessage
                            itemErrorInfo = errorMessageService.GetErrorMessage(profErrorItem.ErrorNumber)
                            itemErrorInfo.PublicErrorDc = String.Format(itemErrorInfo.PublicErrorDc, profErrorItem.Parameters)
                            profErrorItem.Description = itemErrorInfo.PublicErrorDc
                    End Select
                Next
            Next


        Next

#End Region

    End Sub

#Region "GoTo"

    ''' <summary>
    ''' An empty Guid does nothing; otherwise the ID goes into root WorkItem state under "ModelRxID"
    ''' before the model food package node is selected.
    ''' </summary>
    Public Sub GoToModelRx(ByVal modelRxID As Guid)
        If modelRxID <> Guid.Empty Then

            Me.WorkItem.RootWorkItem.State.Item("ModelRxID") = modelRxID
            Dim e As New EventArgs(Of String)
            e.Data = "nodeModelFoodPackage"
            RaiseEvent SelectTreeNodeByName(Me, e)
        End If
    End Sub

    Public Sub GoToFoodRule(ByVal frID As Guid)
        If frID <> Guid.Empty Then

            ' The food rule ID is stored under the "ManufacturerID" key, which is where the food
            ' rule screen is expected to read it.
            Me.WorkItem.RootWorkItem.State.Item("ManufacturerID") = frID
            Dim e As New EventArgs(Of String)
            e.Data = "nodeFoodRule"
            RaiseEvent SelectTreeNodeByName(Me, e)
        End If
    End Sub

    Public Sub GoToContainer(ByVal cntnrID As Guid)
        If cntnrID <> Guid.Empty Then
            Me.WorkItem.RootWorkItem.State.Item("ProductContainerID") = cntnrID
            Dim e As New EventArgs(Of String)

            ' Any delivery method other than exactly "EBT" opens container details; "EBT" opens
            ' subcategory details.
            If Me.StateFoodDeliveryType <> "EBT" Then
                e.Data = "nodeContainerDetails"
            Else
                e.Data = "nodeSubcategoryDetails"
            End If

            RaiseEvent SelectTreeNodeByName(Me, e)

        End If
    End Sub

#End Region

#Region "Status Bar"

    Private Sub DisplayStatus(ByVal statusMessage As String)

        ' Fires the global "StatusUpdate" topic directly on the root WorkItem.
        Me.WorkItem.RootWorkItem.EventTopics("StatusUpdate").Fire(Me, New EventArgs(Of String)(statusMessage), Nothing, PublicationScope.Global)
        ' DoEvents lets the status bar repaint before the blocking service call in Save.
        Windows.Forms.Application.DoEvents()

    End Sub

#End Region

#Region "Register/Unregister Translators"

    ''' <summary>
    ''' Builds and registers fourteen entity translators. The two dataset translators take the
    ''' session ID, and the rest take the stfp ID and the user-name map from the login service. The
    ''' list is returned so RemoveTranslators can unregister exactly these instances.
    ''' </summary>
    Private Function RegisterTranslators() As List(Of IEntityTranslator)

        Dim loginService As LoginController.Interface.Services.ILoginService = Me.WorkItem.Services.Get(Of LoginController.Interface.Services.ILoginService)(True)
        Dim StfpID As Guid = loginService.GetStfpID()
        Dim SessionID As Guid = loginService.GetSessionID()
        Dim userNames As Dictionary(Of Guid, String) = loginService.GetUserNames()
        Dim toReturn As New List(Of IEntityTranslator)
        Dim translatorService As IEntityTranslatorService = WorkItem.Services.Get(Of IEntityTranslatorService)(True)

        Dim modelTranslator As IEntityTranslator = New EntityTranslators.ModelDatsetTranslator(SessionID)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.ModelRxTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.ModProdContainerTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.ModRXPartProfileTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.ParticipantProfileTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.ProdContainerModelTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.FIRebateRateModelTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.DetailProductModelTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.UPCRebateRateModelTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.FoodRulePartProfileTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.FoodRuleProdTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.FoodRulesDatasetTranslator(SessionID)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.FoodRuleTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        modelTranslator = New EntityTranslators.ProductCategoryTranslator(StfpID, userNames)
        toReturn.Add(modelTranslator)
        translatorService.RegisterEntityTranslator(modelTranslator)

        Return toReturn

    End Function

    ''' <summary>
    ''' Unregisters each given instance from the translator service that the WorkItem supplies; it
    ''' must get the list RegisterTranslators returned.
    ''' </summary>
    Private Sub RemoveTranslators(ByVal translators As List(Of IEntityTranslator))
        Dim translatorService As IEntityTranslatorService = WorkItem.Services.Get(Of IEntityTranslatorService)(True)

        For Each translator As IEntityTranslator In translators
            translatorService.RemoveEntityTranslator(translator)
            translator = Nothing
        Next
    End Sub

#End Region

#End Region

End Class
