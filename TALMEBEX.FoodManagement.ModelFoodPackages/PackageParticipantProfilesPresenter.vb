' Presents and edits the links between model Rxs and participant profiles, working on a single
' model dataset entity. OnViewReady registers the Save task and loads the entity from the work
' item's "ModelDatasetEntity" state, or from the proxy service when that state is empty. It then
' gives each active profile a display name and binds the view, which reads the filtered and sorted
' list properties. Add and remove calls change the selected Rx's link lists, and Save sends the
' whole entity through temporarily registered translators, replacing it with the service's reply.
' Close events go through CheckAndSave, whose behaviour depends on a flag set by the "Model
' Package Node Selected" event. That method also reads or clears the work-item state keys this
' presenter shares with others.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.Services.FoodManagement.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
#Region "Class"
Public Class PackageParticipantProfilesPresenter
    Inherits Infrastructure.Interface.Presenter(Of IPackageParticipantProfiles)
#Region "Local Member Variables"
    ''' <summary>
    ''' Working dataset, also kept in WorkItem.State("ModelDatasetEntity"); after each save it is
    ''' replaced by the object translated from the service reply.
    ''' </summary>
    Private _entity As cModelDatsetEntity
    Private _service As TALMEBEX.FoodManagementProxyService.IFoodManagementProxyService
    Private _foodrule As TALMEBEX.FoodRuleController.Interface.Services.IFoodRuleService
    Private _cache As TALMEBEX.CacheConfigController.Interface.Services.ICacheConfigService
    ''' <summary>
    ''' Set once per view load from the "ModelDatasetFilter" state, defaulting to ActiveModels;
    ''' ModelRXs uses it to choose which Rxs to return.
    ''' </summary>
    Private _currentFilter As FMViewModule.Constants.WICConstants.ModelRxListType
    Private _selectedMRX As cModelRx
    ''' <summary>
    ''' Stays Guid.Empty unless GetStateVariables finds a "ModelRxID" in the root work item's state.
    ''' </summary>
    Private _inModelRxID As Guid = Guid.Empty
    ''' <summary>
    ''' Raised by the node-selected event and reset at the end of every CheckAndSave, so one
    ''' selection affects only the next close check.
    ''' </summary>
    Private _modelModuleSelected As Boolean
    Private _translator As Infrastructure.Interface.Services.IEntityTranslatorService
    Private _codeService As TALMEBEX.CodeController.Interface.Services.ICodeService
    ''' <summary>
    ''' Starts empty; when it holds text, Save and the model-module path of CheckAndSave show that
    ''' text and stop instead of continuing.
    ''' </summary>
    Private _strErrorMsg As System.Text.StringBuilder

    ''' <summary>
    ''' Nothing until OnViewReady runs; after that it holds the active profiles with DisplayName
    ''' filled, rebuilt after every save.
    ''' </summary>
    Private _participantProfiles As Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProfile)
    ''' <summary>
    ''' Refilled as a side effect of reading SelectedParticipantProfiles, so its content reflects
    ''' the last Rx passed there.
    ''' </summary>
    Private _autoSwitchItems As New Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProfile)
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Each parameter marked ServiceDependency is supplied by the CompositeUI builder when the
    ''' presenter is created.
    ''' </summary>
    Sub New( _
        <ServiceDependency()> ByVal service As FoodManagementProxyService.IFoodManagementProxyService, _
        <ServiceDependency()> ByVal translator As Infrastructure.Interface.Services.IEntityTranslatorService, _
        <ServiceDependency()> ByVal foodrule As FoodRuleController.Interface.Services.IFoodRuleService, _
        <ServiceDependency()> ByVal cache As CacheConfigController.Interface.Services.ICacheConfigService, _
        <ServiceDependency()> ByVal codeService As CodeController.Interface.Services.ICodeService)
        _service = service
        _translator = translator
        _foodrule = foodrule
        _codeService = codeService
        _cache = cache
        _strErrorMsg = New System.Text.StringBuilder
    End Sub
#End Region

#Region "Check and Save"
    ''' <summary>
    ''' Check if save is needed.  If needed ask user if they want to save and do conditional save.
    ''' </summary>
    ''' <returns>False if the process is cancelled by user, True otherwise</returns>
    Private Function CheckAndSave() As Boolean
        ' Defaults to continuing; only the error-text check, a Cancel answer or a failed save turn
        ' it off.
        Dim bContinue As Boolean = True

        'asigning to entity to state variable to pass the updated entity
        Me.WorkItem.State("ModelDatasetEntity") = _entity

        ' When the model package node was selected, the user is not asked about saving; closing is
        ' allowed only if no error text is pending.
        If Me._modelModuleSelected Then
            bContinue = _strErrorMsg.Length <= 0

            If Not bContinue Then
                MessageBox.Show(_strErrorMsg.ToString, "Save Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            ' Otherwise the user is prompted only if the entity reports changes; the prompt text
            ' is fetched from the error message service.
            If _entity.CheckIfSaveNeeded() Then
                Dim dr As DialogResult = MessageBox.Show( _
                 Me.WorkItem.Services.Get(Of ErrorMessageController.Interface.Services.IErrorMessageService)().GetErrorMessage(9041).PublicErrorDc, _
                 "Save Confirmation", _
                 MessageBoxButtons.YesNoCancel, _
                 MessageBoxIcon.Question)
                ' Yes continues only if Save returns True; No continues and drops the changes;
                ' Cancel, which is also what closing the message box returns, keeps the view open.
                Select Case dr
                    Case Windows.Forms.DialogResult.Yes
                        bContinue = Save()
                    Case Windows.Forms.DialogResult.No
                        bContinue = True
                    Case Windows.Forms.DialogResult.Cancel
                        bContinue = False
                End Select
            Else
                bContinue = True
            End If
        End If
        If bContinue Then
            ' Moving to the model module writes the selected Rx ID for the next view to pick up.
            ' Any other close clears the shared keys, so the next open reloads from the service.
            ' The first branch needs SelectedMRx to be set.
            If Me._modelModuleSelected Then
                Me.WriteStateVariables()
            Else
                Me.WorkItem.State.Remove("ModelDatasetEntity")
                Me.WorkItem.State.Remove("NavigatorPositions")
                Me.WorkItem.State.Remove("VerificationWasRequested")
                Me.WorkItem.RootWorkItem.State.Remove("ModelRxID")
            End If
        End If

        ' Reset here whatever the outcome, so a later close without a new node selection takes the
        ' prompting path.
        Me._modelModuleSelected = False
        Return bContinue
    End Function
#End Region
    ''' <summary>
    ''' Check if save is needed, if yes based on user response save or cancel
    ''' save will happen based on the fact that whether any field is changed or not
    ''' </summary>
    Private Sub CloseMyView(ByVal e As Infrastructure.Interface.EventArgs(Of Boolean))
        ' The result is written back into the event arguments so that the publisher can see
        ' whether the close was cancelled.
        e.Data = CheckAndSave()
        If e.Data Then
            OnCloseView()
        End If
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Package Setup data set entity
    ''' </summary>
    Public ReadOnly Property Data() As cModelDatsetEntity
        Get
            Return _entity
        End Get
    End Property

    ''' <summary>
    ''' read only Model Dataset Rxs
    ''' </summary>
    Friend ReadOnly Property ModelRXs() As ClientList(Of cModelRx)
        Get
            ' Example: with the filter at ActiveModels only Rxs whose Status is "A" are returned,
            ' and InactiveModels keeps "D". Any other filter value returns the entity's own list,
            ' so the sort below then reorders cModelRxList itself.
            Dim fullList As ClientList(Of cModelRx) = Me._entity.cModelRxList
            Dim returnList As New ClientList(Of cModelRx)
            Dim filterList As New Hashtable
            Select Case Me._currentFilter
                Case FMViewModule.Constants.WICConstants.ModelRxListType.ActiveModels
                    filterList.Add("Status", "A")
                    fullList.FindIntheList(filterList, returnList)
                Case FMViewModule.Constants.WICConstants.ModelRxListType.InactiveModels
                    filterList.Add("Status", "D")
                    fullList.FindIntheList(filterList, returnList)
                Case Else
                    returnList = fullList
            End Select
            ' Both branches return the list sorted by Name ascending.
            returnList.SortList("Name", ListSortDirection.Ascending)
            Return returnList
        End Get
    End Property
    ''' <summary>
    ''' Participant Profiles items
    ''' </summary>
    Friend ReadOnly Property ParticipantProfiles() As ClientList(Of cParticipantProfile)
        Get
            Return Me._entity.cParticipantProfileList
        End Get
    End Property

    ''' <summary>
    ''' Profiles with Status "A", collected into a new list and sorted by DisplayName. OnViewReady
    ''' and Save fill DisplayName only after this call, so the order follows names from any earlier
    ''' pass.
    ''' </summary>
    Friend ReadOnly Property ActiveParticipantProfiles() As ClientList(Of cParticipantProfile)
        Get
            Dim fullList As ClientList(Of cParticipantProfile) = Me.ParticipantProfiles
            Dim returnList As New ClientList(Of cParticipantProfile)
            Dim filterList As New Hashtable
            filterList.Add("Status", "A")
            fullList.FindIntheList(filterList, returnList)
            returnList.SortList("DisplayName", ListSortDirection.Ascending)
            Return returnList
        End Get
    End Property
    ''' <summary>
    ''' ModelRXPartprofiles
    ''' </summary>
    Default Friend ReadOnly Property ModelRXPartProfiles(ByVal mrx As cModelRx) As ClientList(Of cModRxPartProfile)
        Get
            ' Default property: indexing the presenter with a model Rx yields that Rx's
            ' participant-profile link list.
            Return mrx.cModRXPartProfileList
        End Get
    End Property

    ''' <summary>
    ''' selected participant profiles for model Rx
    ''' </summary>
    Friend ReadOnly Property SelectedParticipantProfiles(ByVal mrx As cModelRx) As ClientList(Of cParticipantProfile)
        Get
            ' The auto-switch list is cleared on each read and refilled below, so AutoSwitchItems
            ' is only meaningful after this property is read.
            If Not _autoSwitchItems Is Nothing Then
                _autoSwitchItems.Clear()
            End If

            ' Each link is matched against every profile by ID, and inactive profiles are skipped.
            ' A link whose profile is not active or not present adds nothing. Two links to the
            ' same profile add it twice.
            Dim selectedList As New ClientList(Of cParticipantProfile)
            For Each modRXPP As cModRxPartProfile In mrx.cModRXPartProfileList
                For Each participantProfile As cParticipantProfile In Me.ParticipantProfiles
                    If participantProfile.ID = modRXPP.PPro_ID And participantProfile.Status = "A" Then
                        ' DefaultModelIn is stored as the text "True" or "False", so the sort
                        ' below places non-default profiles ("False") before default ones.
                        participantProfile.DisplayNameSelected = modRXPP.DefaultModelIn.ToString
                        selectedList.Add(participantProfile)

                        ' Only links with DefaultModelIn set go into the auto-switch list.
                        If modRXPP.DefaultModelIn Then
                            _autoSwitchItems.Add(participantProfile)
                        End If
                    End If
                Next
            Next

            selectedList.SortList("DisplayNameSelected", ListSortDirection.Ascending)

            Return selectedList
        End Get
    End Property

    ''' <summary>
    ''' Contents depend on the last SelectedParticipantProfiles read.
    ''' </summary>
    Friend ReadOnly Property AutoSwitchItems() As ClientList(Of cParticipantProfile)
        Get
            Return _autoSwitchItems
        End Get
    End Property
    ''' <summary>
    ''' ParticipantProfiles
    ''' </summary>
    Friend ReadOnly Property ParticipantProfilesWithName() As ClientList(Of cParticipantProfile)
        Get
            ' Unlike ActiveParticipantProfiles, this returns the list saved by OnViewReady or
            ' Save, with display names already built.
            Return _participantProfiles
        End Get
    End Property

    ''' <summary>
    ''' CreateModelRXPartProfiles, RemoveModelRXPartProfiles, Save and the model-module close path
    ''' all work on this Rx.
    ''' </summary>
    Friend Property SelectedMRx() As cModelRx
        Get
            Return _selectedMRX
        End Get
        Set(ByVal value As cModelRx)
            _selectedMRX = value
        End Set
    End Property

    Friend ReadOnly Property InModelRxID() As Guid
        Get
            Return _inModelRxID
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Create a new MRX partProfiles for selected food from package dropdown and add to 
    ''' food item added so that we can track items which are to be inserted
    ''' </summary>
    ''' <param name="mRX_ID">Model Rx ID</param>
    ''' <param name="pPro_ID">Participant profile ID</param>
    Public Sub CreateModelRXPartProfiles(ByVal mRX_ID As System.Guid, ByVal pPro_ID As System.Guid)
        ' Requires SelectedMRx to be set. The new link is only held in memory until Save sends the
        ' entity.
        Me.SelectedMRx.cModRXPartProfileList.Add(New cModRxPartProfile(True, mRX_ID, pPro_ID))
    End Sub

    ''' <summary>
    ''' Remove model rx prts profilers from package, used in case of remove button from selected items
    ''' </summary>
    ''' <param name="modRXPP">Model Rx participant profile</param>
    Public Sub RemoveModelRXPartProfiles(ByVal modRXPP As cModRxPartProfile)
        Me.SelectedMRx.cModRXPartProfileList.Remove(modRXPP)

        ' Links that are not new are queued in the deleted list so that the save can remove them.
        ' A link added and removed before saving just disappears.
        If Not modRXPP.isNew Then
            Me.SelectedMRx.cModRXPartProfileDeletedList.Add(modRXPP)
        End If
    End Sub
#End Region
#Region "Event Subscritions"

    ''' <summary>
    ''' Close my Eiew when notified to do so
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Close Args</param>
    <EventSubscription("Close", Thread:=ThreadOption.UserInterface)> _
    Public Sub OnClose(ByVal sender As Object, ByVal e As Infrastructure.Interface.EventArgs(Of Boolean))
        ' Both close topics run the same check, so either one can be vetoed by the user's answer.
        CloseMyView(e)
    End Sub

    ''' <summary>
    ''' Close the presenter and the view
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">EventArgs &lt;bool&gt;</param>
    <EventSubscription("CloseYourView", Thread:=ThreadOption.UserInterface)> _
    Public Sub OnCloseMyView(ByVal sender As Object, ByVal e As Infrastructure.Interface.EventArgs(Of Boolean))
        CloseMyView(e)
    End Sub

    ''' <summary>
    ''' Sets the Model module to selected, this is used when user chooses to save/not save the changes made 
    ''' </summary>
    <EventSubscription("Model Package Node Selected", Thread:=ThreadOption.UserInterface)> _
    Public Sub SetModelPackageModuleSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only sets the flag; CheckAndSave acts on it at the next close.
        Me._modelModuleSelected = True
    End Sub
#End Region
    Public Sub OnCloseView()
        ' The view is closed and the save task and system message removed before disposal; the
        ' presenter disposes itself last, so nothing may use it after this call.
        CloseView()
        Me.RemoveSaveTask()
        Me.RemoveSystemMessage()

        'ensure that the view shuts down
        If TypeOf Me.View Is IDisposable Then
            CType(Me.View, IDisposable).Dispose()
        End If

        Me.Dispose()
    End Sub
#Region "OnViewReady"
    Public Overrides Sub OnViewReady()
        MyBase.OnViewReady()

        ' The save task is added before loading, and GetStateVariables must run before
        ' ActiveParticipantProfiles, which dereferences _entity.
        AddSaveTask("Save", "&Save")
        Me.GetStateVariables()

        'populate participant profiles varibale with name of the selected item
        Me._participantProfiles = Me.ActiveParticipantProfiles
        For Each participant As cParticipantProfile In Me._participantProfiles
            ' Example: a profile with type "I" gets its type description, then " - BF ", then its
            ' infant BF level description. Type "B" uses the mother BF description, and "P" adds
            ' it only when a BF code exists. Other types get just the type description.
            Dim displayName As String = Trim(Me.PartTypeDesc(Trim(participant.ParticipantTypeCd)))
            Select Case Trim(participant.ParticipantTypeCd)
                Case "I"
                    displayName &= " - BF " & Trim(Me.InfantBFLevelDesc(Trim(participant.BFLevelCd)))
                Case "B"
                    displayName &= " - BF " & Trim(Me.MotherBFLevelDesc(Trim(participant.BFLevelCd)))
                Case "P"
                    If Not String.IsNullOrWhiteSpace(Trim(participant.BFLevelCd)) Then
                        displayName &= " - BF " & Trim(Me.MotherBFLevelDesc(Trim(participant.BFLevelCd)))
                    End If
            End Select
            participant.DisplayName = displayName
        Next
        ' Binding happens after the names are filled, so the view sees the finished DisplayName
        ' values.
        Me.View.BindData()
        ShowSystemMessage()
    End Sub

#End Region
    ''' <summary>
    ''' Participant type description
    ''' </summary>
    ''' <param name="sPartTypeCode">Participant type code</param>
    Public ReadOnly Property PartTypeDesc(ByVal sPartTypeCode As String) As String
        Get
            ' Codes are looked up in the ParticipantTypeCd category; callers pass trimmed codes.
            Return _codeService.GetCodeDescription(CodeController.Interface.BusinessEntities.cCodeCategory.ParticipantTypeCd, sPartTypeCode)
        End Get
    End Property

    Public ReadOnly Property InfantBFLevelDesc(ByVal sBFLevelCode As String) As String
        Get
            ' Same lookup, in the InfantBFLevelCd category.
            Return _codeService.GetCodeDescription(CodeController.Interface.BusinessEntities.cCodeCategory.InfantBFLevelCd, sBFLevelCode)
        End Get
    End Property

    Public ReadOnly Property MotherBFLevelDesc(ByVal sBFLevelCode As String) As String
        Get
            ' Same lookup, in the MothersBFLevelCd category; used for both "B" and "P" profiles.
            Return _codeService.GetCodeDescription(CodeController.Interface.BusinessEntities.cCodeCategory.MothersBFLevelCd, sBFLevelCode)
        End Get
    End Property

    ''' <summary>
    ''' Save the Model Packages
    ''' </summary>
    Protected Overrides Function Save() As Boolean
        Me.View.SetFocus()
        Dim bRetVal As Boolean = True
        Dim modelRxId As Guid

        ' With no selected Rx nothing is sent, yet the method still returns True.
        If Me.SelectedMRx Is Nothing Then

        Else
            WorkItem.State("ModelDatasetEntity") = Me._entity

            ' Pending error text aborts before anything reaches the service, and CheckAndSave's
            ' Yes answer then keeps the view open.
            If (_strErrorMsg.Length > 0) Then
                MessageBox.Show(_strErrorMsg.ToString, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            modelRxId = Me.SelectedMRx.ID
            DisplayStatus("Saving Model Packages...")
            ' The entity is pruned before translation, so that pruning affects what is sent to the
            ' service.
            Me._entity.RemoveUnchanged()
            ' The translators exist only for the duration of this call. The Finally removes them
            ' even if SaveModels throws, and in that case _entity keeps its previous object
            ' because the assignment below never runs.
            Dim translators As List(Of Infrastructure.Interface.Services.IEntityTranslator) = _
                            Me.RegisterTranslators()
            Dim newModelData As ModelDatsetEntity
            Try
                newModelData = Me._service.SaveModels(Me._translator.Translate(Of ModelDatsetEntity)(Me._entity))
                Me._entity = Me._translator.Translate(Of cModelDatsetEntity)(newModelData)
            Finally
                Me.RemoveTranslators(translators)
            End Try

            ' The food-rule cache is refreshed only after the service call has returned.
            _cache.UpdateFoodRule()

            ' The reply is re-sorted by name and stored back in state, because the old state entry
            ' still points at the object sent before.
            Me._entity.cModelRxList.SortList("Name", ListSortDirection.Ascending)
            Me.WorkItem.State("ModelDatasetEntity") = Me._entity

            'populate participant profiles varibale with name of the selected item
            'and autoswitch items
            Me._participantProfiles = Me.ActiveParticipantProfiles
            ' Display names are rebuilt the same way as in OnViewReady, because the translated
            ' reply holds new profile objects.
            For Each participant As cParticipantProfile In Me._participantProfiles
                Dim displayName As String = Trim(Me.PartTypeDesc(Trim(participant.ParticipantTypeCd)))
                Select Case Trim(participant.ParticipantTypeCd)
                    Case "I"
                        displayName &= " - BF " & Trim(Me.InfantBFLevelDesc(Trim(participant.BFLevelCd)))
                    Case "B"
                        displayName &= " - BF " & Trim(Me.MotherBFLevelDesc(Trim(participant.BFLevelCd)))
                    Case "P"
                        If Not String.IsNullOrWhiteSpace(Trim(participant.BFLevelCd)) Then
                            displayName &= " - BF " & Trim(Me.MotherBFLevelDesc(Trim(participant.BFLevelCd)))
                        End If
                End Select
                participant.DisplayName = displayName
            Next

            Me.View.BindData()
            DisplayStatus("Ready")
        End If

        ' bRetVal is never changed, so the only False result comes from the error-text exit above.
        Return bRetVal
    End Function

    Public Function Validate(ByVal partProfile As cParticipantProfile) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The True argument makes the service lookup required, so a missing security service raises an
    ''' error instead of returning Nothing.
    ''' </summary>
    Friend Function SetSecurity(ByVal viewName As String) As Infrastructure.Interface.IUnitAccess
        Return Me.WorkItem.Services.Get(Of TALMEBEX.SecurityController.Interface.Services.ISecurityService)(True).GetUnitPermission(viewName)
    End Function
#Region "State Methods"
    Private Sub GetStateVariables()

        ' Reusing the entity already in state keeps any unsaved edits from a previous view in this
        ' work item; only an empty slot triggers a service fetch.
        Dim entity As Object = Me.WorkItem.State("ModelDatasetEntity")
        If entity Is Nothing Then
            Dim newModelEntity As ModelDatsetEntity
            newModelEntity = _service.GetModels()
            Dim translators As List(Of Infrastructure.Interface.Services.IEntityTranslator) = _
                    Me.RegisterTranslators()
            ' Translation needs the registered translators, so registration must come first and
            ' removal after.
            Me._entity = Me._translator.Translate(Of cModelDatsetEntity)(newModelEntity)
            Me.RemoveTranslators(translators)
            Me._entity.cModelRxList.SortList("Name", ListSortDirection.Ascending)
            Me.WorkItem.State("ModelDatasetEntity") = Me._entity
        Else
            Me._entity = CType(entity, cModelDatsetEntity)
            Me._entity.cModelRxList.SortList("Name", ListSortDirection.Ascending)
        End If

        ' The incoming Rx ID is removed once it is read, so it applies to a single view load.
        Dim mrxID As Object = Me.WorkItem.RootWorkItem.State("ModelRxID")
        If Not mrxID Is Nothing Then
            Me._inModelRxID = CType(mrxID, Guid)
            Me.WorkItem.RootWorkItem.State.Remove("ModelRxID")
        End If

        ' The filter is likewise taken once from state and removed; without it, only active models
        ' are shown.
        Dim filter As Object = Me.WorkItem.State("ModelDatasetFilter")
        If Not filter Is Nothing Then
            Me._currentFilter = CType(filter, FMViewModule.Constants.WICConstants.ModelRxListType)
            Me.WorkItem.State.Remove("ModelDatasetFilter")
        Else
            Me._currentFilter = FMViewModule.Constants.WICConstants.ModelRxListType.ActiveModels
        End If

    End Sub

    Private Sub WriteStateVariables()
        ' Stores the selected Rx ID in the root state, where GetStateVariables reads it on the
        ' next load; _selectedMRX must not be Nothing.
        Me.WorkItem.RootWorkItem.State("ModelRxID") = Me._selectedMRX.ID
    End Sub
#End Region
#Region "Fire Events"
    Private Sub DisplayStatus(ByVal statusMessage As String)
        ' The status is published globally, and DoEvents lets the UI repaint it before the long
        ' save call runs.
        Me.WorkItem.RootWorkItem.EventTopics("StatusUpdate").Fire(Me, New EventArgs(Of String)(statusMessage), Nothing, PublicationScope.Global)
        Application.DoEvents()
    End Sub

    <EventPublication("ShowMessages", PublicationScope.Global)> _
    Public Event SendMessages As EventHandler(Of EventArgs(Of ClientList(Of ErrorMessageController.Interface.BusinessEntities.cErrorMessage)))

#End Region
#Region "Entity Translator Methods"
    ''' <summary>
    ''' Builds fourteen translators: the two dataset-level ones take the session ID, and the rest
    ''' take the stfpID and user names. Each is registered and also returned, so that
    ''' RemoveTranslators can unregister exactly these.
    ''' </summary>
    Private Function RegisterTranslators() As List(Of Infrastructure.Interface.Services.IEntityTranslator)

        Dim loginService As TALMEBEX.LoginController.Interface.Services.ILoginService = Me.WorkItem.Services.Get(Of TALMEBEX.LoginController.Interface.Services.ILoginService)(True)
        Dim stfpID As Guid = loginService.GetStfpID
        Dim sessionID As Guid = loginService.GetSessionID
        Dim usernames As Dictionary(Of Guid, String) = loginService.GetUserNames
        Dim translators As New List(Of Infrastructure.Interface.Services.IEntityTranslator)
        Dim translator As Infrastructure.Interface.Services.IEntityTranslator
        Dim translatorService As Infrastructure.Interface.Services.IEntityTranslatorService = _
                Me.WorkItem.Services.Get(Of Infrastructure.Interface.Services.IEntityTranslatorService)(True)

        translator = New EntityTranslators.ModelDatsetTranslator(sessionID)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.ModelRxTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.ModProdContainerTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.ModRXPartProfileTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.ParticipantProfileTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.ProdContainerModelTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.FIRebateRateModelTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.DetailProductModelTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.UPCRebateRateModelTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.FoodRulePartProfileTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.FoodRuleProdTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.FoodRulesDatasetTranslator(sessionID)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.FoodRuleTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New EntityTranslators.ProductCategoryTranslator(stfpID, usernames)
        translators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)


        Return translators
    End Function

    ''' <summary>
    ''' Unregisters each translator from the list produced by RegisterTranslators; the list must be
    ''' the one returned by that same call.
    ''' </summary>
    Private Sub RemoveTranslators(ByVal translators As List(Of Infrastructure.Interface.Services.IEntityTranslator))
        Dim translatorService As Infrastructure.Interface.Services.IEntityTranslatorService = _
                    Me.WorkItem.Services.Get(Of Infrastructure.Interface.Services.IEntityTranslatorService)(True)
        For Each translator As Infrastructure.Interface.Services.IEntityTranslator In translators
            translatorService.RemoveEntityTranslator(translator)
            translator = Nothing
        Next
    End Sub
#End Region
End Class
#End Region
