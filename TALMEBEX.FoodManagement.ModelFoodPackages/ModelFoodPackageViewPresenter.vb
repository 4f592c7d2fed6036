Imports System.ComponentModel
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.CacheConfigController.Interface.Services
Imports TALMEBEX.CodeController.Interface.BusinessEntities
Imports TALMEBEX.CodeController.Interface.Services
Imports TALMEBEX.FoodManagement.ModelFoodPackages.EntityTranslators
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.FMViewModule.Constants
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.FoodManagementProxyService
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.ProfileFallbackController.Interface.Services
Imports TALMEBEX.SecurityController.Interface.Services
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities
Imports TALMEBEX.SystemParameterController.Interface.Services
Imports Microsoft.Practices.EnterpriseLibrary.Validation

''' <summary>
''' Define the Presenter, which inherits from the presenter base that comes in the Smart Client Software Factory.
''' The specific view on which the presenter will operate is declared in the definition of the inherited class.
''' </summary>
Public Class ModelFoodPackageViewPresenter
    Inherits Presenter(Of IModelFoodPackageView)

#Region "Members"

    Private _modelDatasetEntity As cModelDatsetEntity
    Private _foodManagementService As IFoodManagementProxyService
    Private _foodRuleService As IFoodRuleService
    Private _translator As IEntityTranslatorService
    ''' <summary>
    ''' Text in either builder blocks Save and CheckAndSave. ValidatePkg and ValidateFoods refill
    ''' them.
    ''' </summary>
    Private _strErrorMsgPkg As New StringBuilder()
    Private _strErrorMsgFood As New StringBuilder()
    Private _codeService As ICodeService
    Private _systemParmService As ISystemParameterService
    Private _profileFallbackService As IProfileFallbackService
    Private _cacheConfigService As ICacheConfigService
    Private _modelModuleSelected As Boolean
    Private _recStartPosModelRx As Integer = 0
    Private _recPosModelRx As Integer = 0
    Private _defaultMonths As String
    Private _foodCategoryList As ClientList(Of cFoodCategoryReadOnly)
    Private _foodCategoryActiveList As ClientList(Of cFoodCategoryReadOnly)
    Private _containers As ClientList(Of cProdContainerModel)
    ''' <summary>
    ''' These lists are merged when sending messages. Package errors always come before row errors.
    ''' </summary>
    Private _errorsPkg As New ClientList(Of cErrorMessage)
    Private _errorsFood As New ClientList(Of cErrorMessage)
    Private _inModelRxID As Guid = Guid.Empty
    Private _isModelRxNameUnique As Boolean = True
    Private _verificationWasRequested As Boolean = False
    Private _currentFoodRowValid As Boolean = True
    ''' <summary>
    ''' Nothing means the parameter has not been read yet. After the first read it holds "YES" or
    ''' "NO".
    ''' </summary>
    Private _allowProration As String = Nothing
    ''' <summary>
    ''' Nothing means the list has not been built. SetModelRxList rebuilds it from Data each time it
    ''' is called.
    ''' </summary>
    Private _sortedModelRxs As ClientList(Of cModelRx) = Nothing
    Private _currModelRxListType As WICConstants.ModelRxListType
    Private _fallbackAges As Dictionary(Of (Integer, Integer), (Integer, Integer))

    <EventPublication("ShowMessages", PublicationScope.Global)> _
    Public Event SendMessages As EventHandler(Of EventArgs(Of ClientList(Of cErrorMessage)))

    <EventPublication("Select Treenode By Name", PublicationScope.Global)> _
    Public Event SelectTreeNodeByName As EventHandler(Of EventArgs(Of String))

#End Region

#Region "Public Constructor"

    ''' <summary>
    ''' Injects the view into the presenter's constructor.
    ''' CAB will inject the view normally based on the location of the view.
    ''' See the line of code in the Module Initializer that declares the view
    ''' injection location in the workspace.
    ''' Any services that exist in the WorkItem can be injected in the constructor or
    ''' explicitly defined parameters.
    ''' </summary>
    ''' <param name="foodmanagementService"></param>
    ''' <param name="translator"></param>
    Public Sub New(<ServiceDependency()> ByVal foodmanagementService As IFoodManagementProxyService, <ServiceDependency()> ByVal translator As IEntityTranslatorService)
        ' Services marked with setter ServiceDependency are injected after construction, so they
        ' are not yet available here.
        _translator = translator
        _foodManagementService = foodmanagementService
    End Sub

#End Region

#Region "Public Services"

    <ServiceDependency()> _
    Public WriteOnly Property ProfileFallbackService() As IProfileFallbackService
        Set(ByVal value As IProfileFallbackService)
            _profileFallbackService = value
        End Set
    End Property

    <ServiceDependency()> _
    Public WriteOnly Property SystemParmService() As ISystemParameterService
        Set(ByVal value As ISystemParameterService)
            _systemParmService = value
        End Set
    End Property

    <ServiceDependency()> _
    Public WriteOnly Property CodeService() As ICodeService
        Set(ByVal value As ICodeService)
            _codeService = value
        End Set
    End Property

    <ServiceDependency()> _
    Public WriteOnly Property CacheConfigService() As ICacheConfigService
        Set(ByVal value As ICacheConfigService)
            _cacheConfigService = value
        End Set
    End Property

    <ServiceDependency()> _
    Public WriteOnly Property FoodRuleService() As IFoodRuleService
        Set(ByVal value As IFoodRuleService)
            _foodRuleService = value
        End Set
    End Property

#End Region

#Region "Public Properties"

    Public ReadOnly Property Data() As cModelDatsetEntity
        Get
            Return _modelDatasetEntity
        End Get
    End Property

    Public ReadOnly Property UseProfileFallback As Boolean
        Get
            ' The parameter is read again on every access, so a change in the parameter service
            ' applies without a reload.
            Return _systemParmService.GetSystemParameter("Food.Profile.Fallback").CharacterValue.IsEqual("YES")
        End Get
    End Property

    Public ReadOnly Property StateFoodDeliveryType() As String
        Get
            Return _systemParmService.GetSystemParameter("System.FoodBenefitDeliveryMethod").CharacterValue
        End Get
    End Property

    Public ReadOnly Property MaxFILinesToPrint As Integer
        Get
            Return _systemParmService.GetSystemParameter("FI.LinestoPrintonFIMaxNumber").IntegerValue.Value
        End Get
    End Property

    Public ReadOnly Property MaxParticipantFIsPerMonth As Integer
        Get
            Return _systemParmService.GetSystemParameter("FI.MaxNumberofParticipantFISsPerMonth").IntegerValue.Value
        End Get
    End Property

    Public ReadOnly Property InfantExtraOuncesFormulaNoBF As Decimal
        Get
            Return _systemParmService.GetSystemParameter("Food.InfantExtraOuncesFormulaNoBF").DecimalValue.Value
        End Get
    End Property

    Public ReadOnly Property InfantExtraOuncesFormulaPartBF As Decimal
        Get
            Return _systemParmService.GetSystemParameter("Food.InfantExtraOuncesFormulaPartBF").DecimalValue.Value
        End Get
    End Property

    Public ReadOnly Property FormulaMixedFIs As String
        Get
            Return _systemParmService.GetSystemParameter("Food.FormulaMixedFIs").CharacterValue
        End Get
    End Property

    ''' <summary>
    ''' Position of modelRx to be binded to view
    ''' </summary>
    Friend Property RecPosModelRx() As Integer
        Get
            Return _recPosModelRx
        End Get
        Set(ByVal value As Integer)
            _recPosModelRx = value
        End Set
    End Property

    ''' <summary>
    ''' Odd / Even months codes list
    ''' </summary>
    Public ReadOnly Property OddEvenCodes() As ClientList(Of cCode)
        Get
            Return _codeService.GetCodeList(cCodeCategory.OddEvenMonthIn, False).cCodeList
        End Get
    End Property

    ''' <summary>
    ''' Active Odd / Even months codes list
    ''' </summary>
    Friend ReadOnly Property ActiveOddEvenCodes() As ClientList(Of cCode)
        Get
            Dim allcodes As ClientList(Of cCode) = OddEvenCodes
            Dim activeCodes As New ClientList(Of cCode)
            Dim searchHashTable As New Hashtable
            ' Only codes whose Status is "A" are copied into activeCodes.
            searchHashTable.Add("Status", "A")
            allcodes.FindIntheList(searchHashTable, activeCodes)
            Return activeCodes
        End Get
    End Property

    ''' <summary>
    ''' Retrieve list of participant types.
    ''' </summary>
    Public ReadOnly Property ParticipantTypeCodes() As ClientList(Of cCode)
        Get
            Return _codeService.GetCodeList(cCodeCategory.ParticipantTypeCd, False).cCodeList
        End Get
    End Property

    ''' <summary>
    ''' List of BF levels for mothers
    ''' </summary>
    Public ReadOnly Property MotherBFCodes As ClientList(Of cCode)
        Get
            Return _codeService.GetCodeList(cCodeCategory.MothersBFLevelCd, False).cCodeList
        End Get
    End Property

    ''' <summary>
    ''' List of BF levels for infants
    ''' </summary>
    Public ReadOnly Property InfantBFCodes As ClientList(Of cCode)
        Get
            Return _codeService.GetCodeList(cCodeCategory.InfantBFLevelCd, False).cCodeList
        End Get
    End Property

    Public ReadOnly Property FallbackAges As Dictionary(Of (Integer, Integer), (Integer, Integer))
        Get
            If _fallbackAges Is Nothing Then
                ' The fallback ages are fetched once per presenter.
                _fallbackAges = _profileFallbackService.GetProfileFallbacks()
            End If
            Return _fallbackAges
        End Get
    End Property

    Public ReadOnly Property FoodCategoryList As ClientList(Of cFoodCategoryReadOnly)
        Get
            If _foodCategoryList Is Nothing Then
                ' The category list is fetched once per presenter. FoodCategoryActiveList filters
                ' it by date.
                _foodCategoryList = _foodRuleService.GetFoodCategories(False, True)
            End If
            Return _foodCategoryList
        End Get
    End Property

    Public ReadOnly Property FoodCategoryActiveList As ClientList(Of cFoodCategoryReadOnly)
        Get
            Dim effectiveDate As DateTime = View.EffectiveDate
            ' This is recomputed on every read, because the screen's effective date can change.
            ' Only the base category list is cached.
            Dim activeFoodCategoryList As New ClientList(Of cFoodCategoryReadOnly)(FoodCategoryList)
            ' The loop walks a snapshot, so removing entries does not disturb the enumeration.
            For Each foodCategory In activeFoodCategoryList.ToList()
                ' Both bounds include the date itself: a category that ends on the screen date is
                ' still active. Times of day are ignored.
                If foodCategory.EffectiveDtToUse.Date > effectiveDate Or
                    effectiveDate > foodCategory.EndDtToUse.Date Then
                    activeFoodCategoryList.Remove(foodCategory)
                End If
            Next

            _foodCategoryActiveList = activeFoodCategoryList
            Return _foodCategoryActiveList
        End Get
    End Property

    Friend ReadOnly Property Containers As ClientList(Of cProdContainerModel)
        Get
            Return _containers
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of active ProductContainers for the current effective date on the screen. If the current
    ''' effective date is null, then containers are returned with status A only.
    ''' </summary>
    Friend ReadOnly Property ActiveContainers As ClientList(Of cProdContainerModel)
        Get
            Dim allContainers As ClientList(Of cProdContainerModel) = Containers
            Dim activeContainerList As New ClientList(Of cProdContainerModel)

            ' With no bound package there is no date, and the plain status "A" is used instead of
            ' the status on that date.
            Dim effectiveDate As Date? = If(
                View.CurrentBoundItem Is Nothing, New Date?(), View.CurrentBoundItem.EffectiveDtDate
            )

            Dim activeContainerQuery As IEnumerable(Of cProdContainerModel)
            activeContainerQuery = From prodContainer As cProdContainerModel In allContainers
                Where If(effectiveDate.HasValue, prodContainer.StatusUponEffectiveDate(effectiveDate.Value).IsEqual("A"), prodContainer.Status.IsEqual("A"))
                Select prodContainer

            If Not (activeContainerQuery Is Nothing) Then
                If activeContainerQuery.Count > 0 Then
                    activeContainerList.AddRange(activeContainerQuery)
                End If
            End If

            Return activeContainerList
        End Get
    End Property

    Friend ReadOnly Property DefaultUPCPLUEndDate As DateTimeOffset
        Get
            Dim parsedEndDate As DateTimeOffset
            Dim defaultUPCEndDateParm As cSystemParameter = _systemParmService.GetSystemParameter("Food.DefaultUPCPLUEndDate")
            If (Not (defaultUPCEndDateParm Is Nothing) AndAlso
                Not String.IsNullOrEmpty(defaultUPCEndDateParm.CharacterValue) AndAlso
                DateTimeOffset.TryParse(defaultUPCEndDateParm.CharacterValue, parsedEndDate)) Then
                Return parsedEndDate
            End If
            ' A missing, blank or unparsable parameter yields the default DateTimeOffset value,
            ' not an error.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' This is the default property, so callers can index the presenter by food category ID.
    ''' </summary>
    Default Public ReadOnly Property ActiveContainersForCategory(ByVal foodCategoryID As Guid) As ClientList(Of cProdContainerModel)
        Get
            Dim categoryContainers As New ClientList(Of cProdContainerModel)
            Dim searchHashTable As New Hashtable
            searchHashTable.Add("FC_ID", foodCategoryID)
            ActiveContainers.FindIntheList(searchHashTable, categoryContainers)
            If Me.StateFoodDeliveryType = "EBT" Then
                categoryContainers.SortList("EBTFoodItemName", ListSortDirection.Ascending)
            Else
                categoryContainers.SortList("FIDc", ListSortDirection.Ascending)
            End If
            ' Add an 'EmptySelection' Row
            Dim emptySelection As New cProdContainerModel()
            emptySelection.ID = Guid.Empty
            emptySelection.Prod_ID = Guid.Empty
            emptySelection.PriceResendIn = False
            emptySelection.FIDc = String.Empty
            emptySelection.ContainerSizeCd = String.Empty
            emptySelection.DirectShipCandidateIn = False
            ' The blank row carries the category ID, so it stays consistent with the real rows of
            ' the same list.
            emptySelection.FC_ID = foodCategoryID
            emptySelection.Name = String.Empty
            ' The blank row is inserted after sorting, so it is always first in the drop-down.
            categoryContainers.Insert(0, emptySelection)

            Return categoryContainers
        End Get
    End Property

    ''' <summary>
    ''' Retrieve the list of food rules of the active rule set to calculate initial quantities for any newly
    ''' entered model food packages.
    ''' </summary>
    Public ReadOnly Property FoodRulesDataset() As cFoodRulesDatasetEntity
        Get
            ' Get the Food rules of the active rule set
            ' Each read calls the service and translates the rules again. Nothing is cached here.
            Dim foodRulesDS As Services.FoodManagement.BusinessObjects.FoodRulesDatasetEntity = _foodManagementService.GetFoodRules()

            'Translate
            Dim translators As List(Of IEntityTranslator) = RegisterTranslators()
            Dim cliFoodRulesDS As cFoodRulesDatasetEntity = _translator.Translate(Of cFoodRulesDatasetEntity)(foodRulesDS)
            RemoveTranslators(translators)

            ' Descriptions are filled after translation, because the rules arrive with codes only.
            PopulateProfileTypeDescriptions(cliFoodRulesDS)
            Return cliFoodRulesDS
        End Get
    End Property

    Public ReadOnly Property CurrentFoodRowValid() As Boolean
        Get
            Return _currentFoodRowValid
        End Get
    End Property

    Public ReadOnly Property AllowProration As String
        Get
            If _allowProration Is Nothing Then
                Dim prorateAllowedParm As cSystemParameter = _systemParmService.GetSystemParameter("FI.ProrateAllowed")
                If Not (prorateAllowedParm Is Nothing) AndAlso
                    Not String.IsNullOrWhiteSpace(prorateAllowedParm.CharacterValue) Then
                    ' Only trailing spaces are trimmed before a case-insensitive compare. "Yes  "
                    ' gives YES, while " yes" or "Y" gives NO. A missing or blank parameter gives
                    ' YES. The result is cached for the life of the presenter.
                    _allowProration = If(
                        prorateAllowedParm.CharacterValue.TrimEnd.ToLower <> "yes",
                        "NO",
                        "YES"
                    )
                Else
                    _allowProration = "YES"
                End If
            End If
            Return _allowProration
        End Get
    End Property

    Public ReadOnly Property SortedModelRxs As ClientList(Of cModelRx)
        Get
            If _sortedModelRxs Is Nothing Then
                ' The first read defaults to current packages and also writes that filter into
                ' WorkItem state.
                SetModelRxList(WICConstants.ModelRxListType.CurrentRx)
            End If
            Return _sortedModelRxs
        End Get
    End Property

#End Region

#Region "Public Methods"

    Public Overrides Sub OnViewReady()
        MyBase.OnViewReady()

        'Add Save Task
        AddSaveTask("Save", "&Save")

        ' Retrieve WorkItem State Variables
        GetStateVariables()

        'Populate Model Food Items and Populate Food Attributes
        If Me.StateFoodDeliveryType <> "EBT" Then
            'State is FI
            _modelDatasetEntity.DetermineAllContractFormulaFI()
        ElseIf Me.StateFoodDeliveryType = "EBT" Then
            'State is EBT
            _modelDatasetEntity.DetermineAllContractFormulaEBT()
        End If

        'Provides Product Container attributes 
        FillContainers()

        'Populate Product Container Fields and Determine Maximum allowed Full issuances, based on whether prorate is allowed
        _modelDatasetEntity.PopulateFoodItemAttributes(Me.StateFoodDeliveryType)

        ' This needs the model list loaded by GetStateVariables, so it must stay after that call.
        FindModDateandUser()

        ' Update the form based on the current selected row (if one has been selected).
        If _inModelRxID.Equals(Guid.Empty) Then
            ' A package ID handed over from another screen takes priority over the saved navigator
            ' position.
            View.BindData(_recStartPosModelRx)
        Else
            View.BindData(_inModelRxID)
        End If

        'Get and display the error messages if any
        ShowSystemMessage()

        ' Get the default Month list for new Model Rxs (ALL)
        _defaultMonths = GetDefaultMonthsID()

        ' Reading the property here loads the category list and caches it.
        Dim foodCategories As ClientList(Of cFoodCategoryReadOnly) = FoodCategoryList

    End Sub

    ''' <summary>
    ''' Saves the data.
    ''' </summary>
    ''' <returns>
    ''' True if save was successful, false if no save or save failed.
    ''' </returns>
    Protected Overrides Function Save() As Boolean
        ' Force the bound control to set any changes in current focus.
        View.SetFocus()

        ' The entity goes into WorkItem state before anything else, so it is kept even when the
        ' messages below stop the save.
        Dim successfulSave As Boolean = True

        ' Save state variables before making service calls to ensure concurrency checking
        WorkItem.State("ModelDatasetEntity") = _modelDatasetEntity
        ' Are there any error messages?
        If _strErrorMsgPkg.Length > 0 OrElse _strErrorMsgFood.Length > 0 Then
            'show the error messages, do not save
            MessageBox.Show(_strErrorMsgPkg.ToString() + _strErrorMsgFood.ToString(), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Any text left by ValidatePkg or ValidateFoods blocks the save. Nothing is sent to
            ' the service in that case.
            successfulSave = False
            Return successfulSave
        End If

        'Variable ModelRx to store current data being bounded to the View. Get the Current ModelRx before the save. 
        'Save changes by duplicating the record. The old record shouldbe inactivated. 
        'New id generate, the backend service will generate new ids
        Dim currentModelRx = View.CurrentBoundItem
        ' Set the message to the user 

        DisplayStatus("Saving Model Packages...")
        ' Unchanged rows are removed before translation, so only changed packages are sent to
        ' SaveModels.
        _modelDatasetEntity.RemoveUnchanged()
        View.PrepareToSave()

        'Save Model 

        'Translate WIC Model dataset entity to MPC Model dataset entity
        Dim translators As List(Of IEntityTranslator) = RegisterTranslators()
        ' The translators registered just above must stay in place for both the outgoing
        ' translation and the reload. They are removed after GetModels has been translated
        ' back, or when either service call fails.
        Try
            _foodManagementService.SaveModels(_translator.Translate(Of Services.FoodManagement.BusinessObjects.ModelDatsetEntity)(_modelDatasetEntity))

            'Reread from the database
            ' after saving the data Translate back from Food to Client Entities
            _modelDatasetEntity = _translator.Translate(Of cModelDatsetEntity)(_foodManagementService.GetModels())
        Finally
            RemoveTranslators(translators)
        End Try

        'Refresh View Fields by Setting the view data entities
        _cacheConfigService.UpdateFoodRule()

        ' The reloaded entity lacks derived values, so contract formulas, attributes and modified
        ' user and date are rebuilt exactly as in OnViewReady.
        If Me.StateFoodDeliveryType <> "EBT" Then
            'State is FI
            _modelDatasetEntity.DetermineAllContractFormulaFI()
        ElseIf Me.StateFoodDeliveryType = "EBT" Then
            'State is EBT
            _modelDatasetEntity.DetermineAllContractFormulaEBT()
        End If

        'Populate Product Container Fields and Determine Maximum allowed Full issuances, based on whether prorate is allowed
        _modelDatasetEntity.PopulateFoodItemAttributes(Me.StateFoodDeliveryType)
        FindModDateandUser()
        _modelDatasetEntity.cModelRxList.SortList("Name", System.ComponentModel.ListSortDirection.Ascending)
        ' To refresh the _modelDatasetEntity into the state after the save.
        WorkItem.State("ModelDatasetEntity") = _modelDatasetEntity

        'Populate Product Container Fields and Determine Maximum allowed Full issuances, based on whether prorate is allowed
        _modelDatasetEntity.PopulateFoodItemAttributes(Me.StateFoodDeliveryType)

        'Refresh the sorted list and filtering based on the selection drop down list value.
        SetModelRxList(_currModelRxListType)

        ' Bind the data with the view
        If Not (currentModelRx Is Nothing) Then
            ' The package is found again by ID, because the list was rebuilt from the reload and
            ' old positions no longer apply.
            View.BindData(currentModelRx.ID)
        Else
            View.BindData()
        End If
        DisplayStatus("Ready")


        successfulSave = True
        Return successfulSave

    End Function

    ''' <summary>
    ''' Perform cleanup tasks after a save has completed.
    ''' </summary>
    ''' <param name="isdone"></param>
    Protected Overrides Sub EndSave(isdone As Boolean)
        If isdone Then
            ' After a successful save the view goes read-only.
            View.MakeReadOnly(True)
        End If
        MyBase.EndSave(isdone)

    End Sub

    Protected Overrides Sub PrepareToClose()
        MyBase.PrepareToClose()
        View.PrepareToClose()
    End Sub

    ''' <summary>
    ''' Checks to see if the save needs to take place before closing and the form is closed.
    ''' </summary>
    ''' <returns>True if save was successful, false if no save or save failed.</returns>
    Protected Function CheckAndSave() As Boolean
        ' Force the bound control to set any changes in current focus.
        View.SetFocus()

        Dim successfulSave As Boolean = True

        ' Set the group Rule entity to the state.
        WorkItem.State("ModelDatasetEntity") = _modelDatasetEntity

        'Saving only the current ModelRx
        If _modelModuleSelected Then
            ' When the switch is to another model package node, nothing is prompted. The move is
            ' blocked only while package or row messages exist.
            successfulSave = _strErrorMsgPkg.Length <= 0 AndAlso _strErrorMsgFood.Length <= 0
            If Not successfulSave Then
                MessageBox.Show(_strErrorMsgPkg.ToString() + _strErrorMsgFood.ToString(), "Save Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            ' Check and see if the navigation should be suppressed. This is only
            ' the case when the data has changed.
            If _modelDatasetEntity.CheckIfSaveNeeded() OrElse Not View.CurrentBoundItem.SortOrderAssigned Then
                ' The prompt appears when the dataset reports changes or when the bound package
                ' has no sort order yet.
                Dim result As DialogResult = MessageBox.Show(
                    WorkItem.Services.Get(Of IErrorMessageService)(True).GetErrorMessage(9041).PublicErrorDc, _
                    "Save Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                Select Case result
                    Case DialogResult.Yes
                        ' Save the data.
                        successfulSave = Save()
                    ' Choosing No discards the edits for navigation purposes. An empty message
                    ' list is published so old errors leave the messages pane.
                    Case DialogResult.No
                        ' Create an empty _errors list because the previous errors
                        ' are no longer relevant.
                        Dim errorMessages As New ClientList(Of cErrorMessage)

                        ' Send the previous errors to the screen.
                        RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(errorMessages))

                        ' No save, don't suppress.
                        successfulSave = True
                    ' Cancel blocks the move and selects the food package node again in the tree.
                    Case DialogResult.Cancel
                        ' Select the FoodPackage node
                        Dim selectName As New EventArgs(Of String)
                        selectName.Data = "nodeModelFoodPackage"
                        RaiseEvent SelectTreeNodeByName(Me, selectName)
                        successfulSave = False
                End Select
            Else
                successfulSave = True
            End If
        End If

        ' Staying inside the module keeps the dataset in state, so unsaved edits survive. Leaving
        ' removes it, so the next open reloads from the service.
        If (successfulSave) Then
            If _modelModuleSelected Then
                'No need to delete the state variables
                WriteStateVariables()
            Else
                WorkItem.State.Remove("ModelDatasetEntity")
                WorkItem.State.Remove("NavigatorPositions")
                WorkItem.State.Remove("VerificationWasRequested")
            End If
        End If

        ' The node-selected flag applies to one navigation only. The next check prompts again
        ' unless the event fires first.
        _modelModuleSelected = False
        Return successfulSave
    End Function

    ''' <summary>
    ''' Close the View
    ''' </summary>
    Public Sub OnCloseView()
        ' Cleanup order: the view is closed, then the save task and messages section are removed,
        ' the view is disposed if it can be, and the presenter is disposed last.
        CloseView()

        RemoveSaveTask()

        ' Remove System Messages section, if it exists
        RemoveSystemMessage()

        If TypeOf View Is IDisposable Then
            CType(View, IDisposable).Dispose()
        End If
        Dispose()
    End Sub
    ' Closes the view if any required cleanup is done.
    Private Sub CloseMyView(ByVal e As EventArgs(Of Boolean))
        ' e.Data returns the result to the publisher of the close event. False keeps the view
        ' open.
        e.Data = CheckAndSave()

        If e.Data Then
            OnCloseView()
        End If
    End Sub

    ''' <summary>
    ''' Confirm before deletion
    ''' </summary>
    ''' <param name="displayValue">Information to be displayed for confirmation</param>
    ''' <returns>boolean</returns>
    Public Function ConfirmDeletion(ByVal displayValue As String) As Boolean
        Dim errorMessage As cErrorMessage = WorkItem.Services.Get(Of IErrorMessageService)().GetErrorMessage(9040)
        ' The message text is used as a format string, with displayValue as its first argument.
        errorMessage.PublicErrorDc = String.Format(errorMessage.PublicErrorDc, displayValue)
        Dim result As DialogResult = MessageBox.Show(errorMessage.PublicErrorDc, "Delete Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' Closing the dialog without choosing Yes counts as No.
        Return result.Equals(DialogResult.Yes)
    End Function

    ''' <summary>
    ''' Sets Boolean for determining actions at save and when initializing presenters.
    ''' Flag is set and passed to notify presenter that when save, only the modelRx
    ''' information should be saved. (Processing derived view is unnecessary.)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    <EventSubscription("Model Package Node Selected", Thread:=ThreadOption.UserInterface)> _
    Public Sub SetModelPackageModuleSelected(ByVal sender As Object, ByVal e As EventArgs)
        ' The flag is read and then cleared by the next CheckAndSave, so it must be raised before
        ' that check runs.
        _modelModuleSelected = True
    End Sub

    ''' <summary>
    ''' This event to fire then the close event fired from the Main form, fires.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    <EventSubscription("CloseYourView", Thread:=ThreadOption.UserInterface)> _
    Public Sub OnCloseMyView(ByVal sender As Object, ByVal e As EventArgs(Of Boolean))
        CloseMyView(e)
    End Sub

    ''' <summary>
    ''' This event to fire then the close event fired from the side tree view, fires.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    <EventSubscription("Close", Thread:=ThreadOption.UserInterface)> _
    Public Sub OnClose(ByVal sender As Object, ByVal e As EventArgs(Of Boolean))
        CloseMyView(e)
    End Sub

    Public Function CreateModelRx() As cModelRx
        Dim modelRx As New cModelRx(True, DefaultUPCPLUEndDate)
        If (Me.StateFoodDeliveryType = "EBT") Then
            ' FI packages keep the counts set by the cModelRx constructor.
            modelRx.FullChecksNr = 1 ' EBT transactions, allow one full only
            modelRx.Partial2ChecksNr = 1
            modelRx.Partial1ChecksNr = 1
        End If
        Return modelRx
    End Function

    Public Function CreateModelProdContainer(ByVal modRxID As Guid) As cModProdContainer
        ' _defaultMonths is set near the end of OnViewReady and is Nothing before that.
        Return New cModProdContainer(True, modRxID, _defaultMonths)
    End Function

    Public Function ValidatePkg(ByRef package As cModelRx) As Boolean
        ' Only the package builder is reset. Row errors from the last ValidateFoods stay and are
        ' merged into the result below.
        _strErrorMsgPkg.Length = 0
        'Populate Contract Formula, EBT or FI
        If Me.StateFoodDeliveryType <> "EBT" Then
            'State is FI
            _modelDatasetEntity.DetermineContractFormulaFI(package)
        ElseIf Me.StateFoodDeliveryType = "EBT" Then
            'State is EBT
            _modelDatasetEntity.DetermineContractFormulaEBT(package)
        End If
        'Validate package
        Dim errMessageService As IErrorMessageService = WorkItem.Services.Get(Of IErrorMessageService)(True)
        _errorsPkg.Clear()
        package.StateFoodDeliveryType = Me.StateFoodDeliveryType
        package.FormulaMixedFIs = FormulaMixedFIs
        ' These values are set on the package right before Validate, so the cModelRx checks see
        ' the current delivery type, mixed-FI setting, dataset and proration flag.
        package.ModelDatasetReference = Data
        package.AllowProration = AllowProration
        Dim retVal As ValidationResults = Validation.Validate(Of cModelRx)(package)

        'Validate for Uniqueness of Name on ModelRx
        If (Not IsModelRxNameUnique(package)) Then
            Dim params As New List(Of String)()
            params.Add("The ModelRx name")
            ' The name check runs apart from Validate and reports as id 9006, with the label as
            ' its format argument.
            retVal.AddResult(New WICValidationResult(params, "9006", Me, "Name", Nothing, Nothing))
        End If

        ' Get the Text of the error from the retval entity and the Get the
        ' rest of the information from the message service
        For Each result As WICValidationResult In retVal
            ' Every result must be a WICValidationResult whose Message is a numeric error id. The
            ' For Each cast or Convert.ToInt32 throws otherwise.
            Dim validationError As cErrorMessage = errMessageService.GetErrorMessage(Convert.ToInt32(result.Message))
            validationError.PublicErrorDc = String.Format(validationError.PublicErrorDc, result.Parameters)
            _strErrorMsgPkg.AppendLine(validationError.PublicErrorDc)
            _errorsPkg.Add(validationError)
        Next
        ' Error for valid row, fire sendmessages with nothing
        ' in the Errors list. 
        If _errorsFood.Count = 0 Then
            'No errors with the rows as well show only pkg errors (if any)
            _currentFoodRowValid = True
            ' Returns True only when both the package and the row error lists are empty. Any row
            ' error makes the whole check fail, even if the package itself is valid.
            RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(_errorsPkg))
            Return (_errorsPkg.Count = 0)

        ElseIf _errorsPkg.Count = 0 Then
            'some rows have errors but the package does not have 
            RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(_errorsFood))
            Return (_errorsFood.Count = 0)
        Else
            'both rows and the package have (different) errors
            Dim combinedErrors As New ClientList(Of cErrorMessage)
            For Each errPkg As cErrorMessage In _errorsPkg
                combinedErrors.Add(errPkg)
            Next
            For Each errFood As cErrorMessage In _errorsFood
                combinedErrors.Add(errFood)
            Next
            RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(combinedErrors))
            Return False
        End If
    End Function

    Public Function ValidateFoods(ByRef food As cModProdContainer) As Boolean
        ' Only the row builder is reset. Package errors from the last ValidatePkg stay and are
        ' merged into the result below, so they keep blocking Save.
        _strErrorMsgFood.Length = 0
        _currentFoodRowValid = True
        ' Get a reference to the Error Message service
        Dim errMessageService As IErrorMessageService = WorkItem.Services.Get(Of IErrorMessageService)(True)
        _errorsFood.Clear()
        ' Verify if the Product Container has been selected
        If Not food.PCon_ID = Guid.Empty Then
            ' Container fields must be copied onto the row before validation, because the checks
            ' read them.
            PopulateContainerFields(food)
        Else
            food.OPCon_ID = New Guid?(Guid.Empty) ' sets Other Container to empty Guid 
        End If
        ' Validate the food quantities
        food.StateFoodDeliveryType = Me.StateFoodDeliveryType
        food.AllowProration = AllowProration
        Dim retVal As ValidationResults = Validation.Validate(Of cModProdContainer)(food)
        'Error for invalid row
        For Each valResult As WICValidationResult In retVal
            Dim validationError As cErrorMessage = errMessageService.GetErrorMessage(Convert.ToInt32(valResult.Message))
            validationError.PublicErrorDc = String.Format(validationError.PublicErrorDc, valResult.Parameters)
            _currentFoodRowValid = False
            _errorsFood.Add(validationError)
            _strErrorMsgFood.AppendLine(validationError.PublicErrorDc)
        Next
        ' Error for valid row
        If _errorsFood.Count = 0 Then
            ' A valid row sends the package errors alone, if any.
            RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(_errorsPkg))
            Return _errorsPkg.Count = 0
        Else
            'both rows and the package have (different) errors
            Dim combinedErrors As New ClientList(Of cErrorMessage)
            For Each errPkg As cErrorMessage In _errorsPkg
                combinedErrors.Add(errPkg)
            Next

            For Each errFood As cErrorMessage In _errorsFood
                combinedErrors.Add(errFood)
            Next
            RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(combinedErrors))
            Return False
        End If
    End Function

    Friend Sub ClearFoodErrors()
        _strErrorMsgFood.Length = 0
        _errorsFood.Clear()
        ' The removed line's messages leave the messages list too; what still blocks Save stays.
        RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(_errorsPkg))
    End Sub

    Public Sub SetModelRxList(ByVal modelRxList As WICConstants.ModelRxListType)
        ' The filter is remembered so that Save can rebuild the same list after it reloads the
        ' dataset.
        _currModelRxListType = modelRxList

        Select Case modelRxList
            Case WICConstants.ModelRxListType.CurrentRx
                ' A package whose EndDt is today still counts as current. It counts as expired
                ' only from the next day on.
                _sortedModelRxs = New ClientList(Of cModelRx)(
                    From x As cModelRx In Data.cModelRxList
                    Where x.EndDt >= Today.Date
                    Order By x.Name
                )
                WorkItem.State("ModelDatasetFilter") = WICConstants.ModelRxListType.CurrentRx
            Case WICConstants.ModelRxListType.ExpiredRx
                _sortedModelRxs = New ClientList(Of cModelRx)(
                    From x As cModelRx In Data.cModelRxList
                    Where x.EndDt < Today.Date
                    Order By x.Name
                )
                WorkItem.State("ModelDatasetFilter") = WICConstants.ModelRxListType.ExpiredRx
            Case Else
                _sortedModelRxs = New ClientList(Of cModelRx)(
                    From x As cModelRx In Data.cModelRxList
                    Order By x.Name
                )
                WorkItem.State("ModelDatasetFilter") = WICConstants.ModelRxListType.AllRx
        End Select
    End Sub

    Friend Function IsModelRxNameUnique(ByVal ModelRx As cModelRx) As Boolean
        ' The package is excluded by reference, not by ID. A second object with the same name
        ' still counts as a duplicate.
        Return IsNothing((From mRx As cModelRx In Data.cModelRxList Where mRx IsNot ModelRx AndAlso ModelRx.Name.IsEqual(mRx.Name)).FirstOrDefault())
    End Function

    Friend Function WarnInactiveOrExpiredProdContainers(prodContainers As List(Of String)) As Boolean
        Dim warningMessage As StringBuilder = New StringBuilder(WorkItem.Services.Get(Of IErrorMessageService)().GetErrorMessage(9604).PublicErrorDc).AppendLine()
        warningMessage.AppendLine()
        For Each prodContainer As String In prodContainers
            warningMessage.Append(prodContainer).AppendLine()
        Next

        ' The dialog has only an OK button and is shown as a warning. It lists one container per
        ' line under the message text.
        Dim result As DialogResult = MessageBox.Show(warningMessage.ToString, "Inactive or Expired Product Containers",
            MessageBoxButtons.OK, MessageBoxIcon.Exclamation
        )

        Return result.Equals(DialogResult.OK)
    End Function

    Friend Function DoErrorsExist() As Boolean
        ' True while either the package or the row list holds an error from the last validation.
        Return (_errorsFood.Count > 0 OrElse _errorsPkg.Count > 0)
    End Function

    Friend Function VerifyFoodMayBeDeleted(ByRef foodToDelete As cModProdContainer) As Boolean
        Dim mayDelete As Boolean = True
        For Each food As cModProdContainer In View.CurrentBoundItem.cModProdContainerList
        Next
        If (Not mayDelete) Then
            Dim errorMessage As cErrorMessage = WorkItem.Services.Get(Of IErrorMessageService)(True).GetErrorMessage(0)
            errorMessage.PublicErrorDc = String.Format(errorMessage.PublicErrorDc)
            MessageBox.Show(errorMessage.PublicErrorDc, "Remove Row Not Allowed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        Return mayDelete

    End Function


    Friend Sub VerifyOneFoodPackage()

        ' Rules, fallback ages and the fallback flag are assigned to Data before verifying,
        ' because verification reads them from there.
        Data.FoodRulesDataset = Me.FoodRulesDataset
        Data.FallbackAges = Me.FallbackAges
        Data.UseProfileFallback = Me.UseProfileFallback

        ' The request flag is written to WorkItem state by WriteStateVariables when the view stays
        ' within the module.
        _verificationWasRequested = True
        Dim verified = Data.VerifyOneModelFoodPackage(View.CurrentBoundItem, Me.StateFoodDeliveryType, MaxFILinesToPrint, MaxParticipantFIsPerMonth, FormulaMixedFIs,
                                                     InfantExtraOuncesFormulaNoBF, InfantExtraOuncesFormulaPartBF)
        If verified Then
            MessageBox.Show("Verification Package " + View.CurrentBoundItem.Name + " Successful", "Model Verification", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else

            Dim selectName As New EventArgs(Of String)
            selectName.Data = "nodeVerificationResults"
            ' A failed verification shows its details in the verification results node instead of
            ' a message box.
            RaiseEvent SelectTreeNodeByName(Me, selectName)

        End If
    End Sub

    Friend Sub VerifyAllFoodPackages()

        ' Rules, fallback ages and the fallback flag are assigned as for one package.
        Data.FoodRulesDataset = Me.FoodRulesDataset
        Data.FallbackAges = Me.FallbackAges
        Data.UseProfileFallback = Me.UseProfileFallback
        _verificationWasRequested = True
        Dim verified = Data.VerifyAllModelFoodPackages(Me.StateFoodDeliveryType, MaxFILinesToPrint, MaxParticipantFIsPerMonth, FormulaMixedFIs,
                                                         InfantExtraOuncesFormulaNoBF, InfantExtraOuncesFormulaPartBF)
        If verified Then
            MessageBox.Show("Verification of All Packages Successful", "Model Verification", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else

            Dim selectName As New EventArgs(Of String)
            selectName.Data = "nodeVerificationResults"
            RaiseEvent SelectTreeNodeByName(Me, selectName)
        End If

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Return variables from the state OR instantiate objects that should be in the state and put them there
    ''' </summary>
    Private Sub GetStateVariables()
        ' A dataset already in state is reused, so unsaved edits survive switching between nodes.
        ' It is sorted by name again in either branch.
        Dim modelObjectState = WorkItem.State("ModelDatasetEntity")
        If modelObjectState Is Nothing Then
            'not in state
            Dim foodModelSDataset As Services.FoodManagement.BusinessObjects.ModelDatsetEntity = _foodManagementService.GetModels()
            Dim translators As List(Of IEntityTranslator) = RegisterTranslators()
            _modelDatasetEntity = _translator.Translate(Of cModelDatsetEntity)(foodModelSDataset)
            RemoveTranslators(translators)
            _modelDatasetEntity.cModelRxList.SortList("Name", System.ComponentModel.ListSortDirection.Ascending)
            'put it in state
            WorkItem.State("ModelDatasetEntity") = _modelDatasetEntity
        Else
            _modelDatasetEntity = CType(modelObjectState, cModelDatsetEntity)
            _modelDatasetEntity.cModelRxList.SortList("Name", System.ComponentModel.ListSortDirection.Ascending)
        End If

        Dim positionsInList = WorkItem.State("NavigatorPositions")
        If Not (positionsInList Is Nothing) Then
            Dim list As List(Of Integer) = positionsInList
            ' Only the first stored position is used. It sets both the start position and the
            ' current position.
            _recStartPosModelRx = list(0)
            _recPosModelRx = list(0)
        End If

        ' If the Model Package Name window was called from another screen, then this
        ' state variable will have a value.
        Dim rootModelRxID = WorkItem.RootWorkItem.State("ModelRxID")
        If Not rootModelRxID Is Nothing Then
            _inModelRxID = rootModelRxID
            ' The handed-over ID is removed once read, so it applies to a single opening only.
            WorkItem.RootWorkItem.State.Remove("ModelRxID")
        End If

    End Sub

    Private Sub WriteStateVariables()
        Dim indexList As New List(Of Integer)
        indexList.Add(_recPosModelRx)
        ' Only the current position is kept, stored as a one-element list to match what
        ' GetStateVariables reads.
        WorkItem.State("NavigatorPositions") = indexList
        If Not View.CurrentBoundItem Is Nothing Then
            ' The root state carries the current package ID, so the next opening binds to the same
            ' package by ID.
            WorkItem.RootWorkItem.State("ModelRxID") = View.CurrentBoundItem.ID
        End If
        WorkItem.State("VerificationWasRequested") = _verificationWasRequested

    End Sub

    ''' <summary>
    ''' Find the defalult Month ID from the Setup of the code Months
    ''' In the future we will set the default value to all Months(1,2,3,4,5,6,7,8,9,10,11,12)
    ''' </summary>
    Private Function GetDefaultMonthsID() As String
        Dim defaultValue As String = String.Empty
        For Each oCode As cCode In OddEvenCodes
            If oCode.LongDc.Trim.ToLower = "all" Then
                ' The first code whose long description is "all" (trimmed, any case) wins. If none
                ' matches, new food lines get an empty month value.
                defaultValue = oCode.AssignedCd
                Exit For
            End If
        Next
        Return defaultValue

    End Function

    Private Sub FillContainers()
        _containers = New ClientList(Of cProdContainerModel)

        Dim emptyContainer As New cProdContainerModel()
        emptyContainer.ID = Guid.Empty
        emptyContainer.FIDc = String.Empty
        emptyContainer.Name = String.Empty
        ' The blank entry goes in first. For FI the dataset order follows it. For EBT the whole
        ' list, blank entry included, is sorted by EBT item name.
        _containers.Insert(0, emptyContainer)
        For Each prodContainer As cProdContainerModel In Data.cProdContainerModelList
            _containers.Add(prodContainer)
        Next
        If Me.StateFoodDeliveryType = "EBT" Then
            _containers.SortList("EBTFoodItemName", ListSortDirection.Ascending)
        End If

    End Sub

    Friend Sub PopulateContainerFields(ByRef food As cModProdContainer)
        ' Rows whose own ID is empty are left untouched, even when a container is selected.
        If Not food.ID = Guid.Empty Then
            ' With no container chosen the line goes back to neutral values: minimum issuance 1,
            ' whole issuance code and MaxStartFI 0. This keeps stale container data off the row.
            If food.PCon_ID = Guid.Empty Then
                food.OPCon_ID = New Guid?(Guid.Empty)
                food.Name = String.Empty
                food.CashValueVoucher = False
                food.CombineAverageIn = False
                food.ProrateToZeroIn = False
                food.Prorate2Pct = 0
                food.Prorate1Pct = 0
                food.MinimumIssuanceNr = 1
                food.MultiplierIssuanceNr = Nothing
                food.DecimalBasedIssuanceCd = "WHOL"
                food.MaxStartFI = 0
            Else

                ' _containers holds every container from the dataset plus the blank entry, not
                ' only the active ones. A line that points at an inactive container still gets its
                ' fields filled.
                For Each pCon As cProdContainerModel In _containers
                    If pCon.ID = food.PCon_ID Then
                        food.OPCon_ID = pCon.OPCon_ID
                        If Me.StateFoodDeliveryType <> "EBT" Then
                            'State is FI
                            food.Name = pCon.FIDc
                        ElseIf Me.StateFoodDeliveryType = "EBT" Then
                            'State is EBT
                            food.Name = pCon.EBTFoodItemName
                        End If
                        If pCon.CashValueVoucherIn.HasValue Then
                            food.CashValueVoucher = pCon.CashValueVoucherIn.Value
                        Else
                            food.CashValueVoucher = False
                        End If
                        food.CombineAverageIn = pCon.CombineAverageIn
                        food.ProrateToZeroIn = pCon.ProrateToZeroIn
                        food.Prorate2Pct = pCon.Prorate2Pct
                        food.Prorate1Pct = pCon.Prorate1Pct
                        food.MinimumIssuanceNr = pCon.MinimumIssuanceNr
                        food.MultiplierIssuanceNr = pCon.MultiplierIssuanceNr
                        food.DecimalBasedIssuanceCd = pCon.DecimalBasedIssuanceCd
                        food.FC_ID = pCon.FC_ID
                        food.CategoryNr = pCon.CategoryNr
                        'Populate the MaxStartFI value

                        food.MaxStartFI = 0
                        ' A cash value voucher line always ends with MaxStartFI 0, whatever the
                        ' package's full or partial counts are.
                        If food.CashValueVoucher = True Then
                            'true for formula and non formula
                            food.MaxStartFI = 0
                            Return
                        Else
                            'false for non formula items...
                            'true formula for EBT
                            'true or false for FI formula....handle through mixed FIs...!mixedFIs = Formula only, otherwise full and partial items....
                            Dim allowPartialIssInCash As Boolean
                            If pCon.FormulaIn = True OrElse (pCon.MedicalFoodIn.HasValue AndAlso
                                pCon.MedicalFoodIn.Value = True) Then
                                'EBT uses Formula so this value needs to always be filled.
                                'if formula, check mixed Formula and Nonformula FIs allowed in one participant's FI transaction
                                If Not String.IsNullOrEmpty(FormulaMixedFIs) Then
                                    ' A formula or medical food gets allowPartialIssInCash only
                                    ' when FormulaMixedFIs is anything other than "yes" (trimmed,
                                    ' any case). An empty parameter also counts as True.
                                    ' Non-formula items always get False.
                                    If FormulaMixedFIs.Trim.ToLower <> "yes" Then
                                        allowPartialIssInCash = True
                                    Else
                                        allowPartialIssInCash = False
                                    End If
                                Else
                                    allowPartialIssInCash = True
                                End If

                            Else
                                allowPartialIssInCash = False
                            End If

                            ' When allowPartialIssInCash is True, MaxStartFI stays 0 and the
                            ' package's check counts are never read.
                            If allowPartialIssInCash = True Then
                                'these are cash items which when exchanged for full requires Partials to be in cash
                                food.MaxStartFI = 0
                                Return
                            Else
                                'these are either formula items or FI items from USDA guidance to state.
                                'First we are going to set the maximum number of full checks
                                food.MaxStartFI = 1
                                If View.CurrentBoundItem Is Nothing Then
                                    Return
                                End If
                                If View.CurrentBoundItem.FullChecksNr.HasValue Then
                                    If (View.CurrentBoundItem.FullChecksNr.Value > 0) Then
                                        food.MaxStartFI = View.CurrentBoundItem.FullChecksNr.Value
                                    End If
                                End If
                                ' Without proration the partial counts must not lower the limit,
                                ' so only the full count applies.
                                If Not AllowProration.IsEqual("YES") Then Return 'do we care of Fulls and no proration allowed?
                                If View.CurrentBoundItem.Partial2ChecksNr.HasValue Then
                                    ' A partial count lowers MaxStartFI only when it is above zero
                                    ' and below the current value. A zero or empty partial count
                                    ' never sets the limit to 0.
                                    If (View.CurrentBoundItem.Partial2ChecksNr.Value < food.MaxStartFI) Then
                                        If (View.CurrentBoundItem.Partial2ChecksNr.Value > 0) Then
                                            food.MaxStartFI = View.CurrentBoundItem.Partial2ChecksNr.Value
                                        End If
                                    End If
                                End If

                                If View.CurrentBoundItem.Partial1ChecksNr.HasValue Then
                                    If (View.CurrentBoundItem.Partial1ChecksNr.Value < food.MaxStartFI AndAlso
                                        View.CurrentBoundItem.Partial1ChecksNr.Value > 0
                                    ) Then
                                        food.MaxStartFI = View.CurrentBoundItem.Partial1ChecksNr.Value
                                        Return
                                    End If
                                End If

                            End If

                        End If

                    End If

                Next
            End If

        End If

    End Sub

    Private Sub FindModDateandUser()
        For Each ModelRx As cModelRx In Data.cModelRxList
            Dim ModRxModUser As String = ModelRx.ModifiedUserName
            Dim ModRxLocalModifiedDt As DateTime = ModelRx.LocalModifiedDt
            Dim ModRxLocalModifiedDate As String = ModelRx.LocalModifiedDate
            For Each modProdContainer As cModProdContainer In ModelRx.cModProdContainerList
                ' The local modified date of each line is compared with the running date. The last
                ' line that passes sets the displayed date and user, so the package shows the newest
                ' change across itself and its lines.
                If (modProdContainer.LocalModifiedDt > ModRxLocalModifiedDt) Then
                    ModRxLocalModifiedDt = modProdContainer.LocalModifiedDt
                    ModRxModUser = modProdContainer.ModifiedUserName
                    ModRxLocalModifiedDate = modProdContainer.LocalModifiedDate
                End If
            Next
            ModelRx.AllModifiedDate = ModRxLocalModifiedDate
            ModelRx.AllModifiedUser = ModRxModUser

        Next

    End Sub

    Private Sub PopulateProfileTypeDescriptions(ByRef rulesDS As cFoodRulesDatasetEntity)
        For Each partProfile In rulesDS.cParticipantProfileList
            'Add description of the type
            For Each code In ParticipantTypeCodes
                ' ParticipantTypeCodes calls the code service on every read, so this loop fetches
                ' the list once per profile. Codes are matched on trimmed values.
                If code.AssignedCd.Trim() = partProfile.ParticipantTypeCd.Trim() Then
                    partProfile.PartTypeCodeDescription = code.LongDc
                    Exit For
                End If
            Next
            'Add description of the Breastfeeding code if any
            If Trim(partProfile.ParticipantTypeCd) = "I" Then
                ' Infant profiles ("I") take infant breastfeeding codes and "B" profiles take
                ' mother codes. The text becomes "<type> - BF <level>". Other types get no suffix,
                ' and without a matching level code the suffix is skipped.
                For Each Code In InfantBFCodes
                    If Code.AssignedCd.Trim() = partProfile.BFLevelCd.Trim() Then
                        partProfile.PartTypeCodeDescription += " - BF " + Code.LongDc.Trim()
                        Exit For
                    End If
                Next
            ElseIf Trim(partProfile.ParticipantTypeCd) = "B" Then
                For Each Code In MotherBFCodes
                    If Code.AssignedCd.Trim() = partProfile.BFLevelCd.Trim() Then
                        partProfile.PartTypeCodeDescription += " - BF " + Code.LongDc.Trim()
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    Friend Function SetSecurity(ByVal viewName As String) As IUnitAccess
        Return WorkItem.Services.Get(Of ISecurityService)(True).GetUnitPermission(viewName)
    End Function

    ''' <summary>
    ''' Fires event to send status message and calls Applicaiton.DoEvents
    '''  so that message will be displayed immediately instead of waiting for processor to free up.
    ''' </summary>
    ''' <param name="statusMessage"></param>
    Private Sub DisplayStatus(ByVal statusMessage As String)

        WorkItem.RootWorkItem.EventTopics("StatusUpdate").Fire(Me, New EventArgs(Of String)(statusMessage), Nothing, PublicationScope.Global)
        ' DoEvents lets the status text paint at once. It also processes any other pending input
        ' on the screen while the caller is still running.
        Application.DoEvents()

    End Sub

#Region " EntityTranslator Methods "

    ''' <summary>
    ''' Registers the translators for this screen
    ''' </summary>
    ''' <returns>The list of translators created by this method</returns>
    Private Function RegisterTranslators() As List(Of IEntityTranslator)

        ' Get the STFP and SessionID from LoginService
        Dim loginService As ILoginService = WorkItem.Services.Get(Of ILoginService)(True)
        ' The login values are read once per registration and shared by every translator built
        ' below.
        Dim stfp As Guid = loginService.GetStfpID
        Dim sessionID As Guid = loginService.GetSessionID
        Dim userNames As Dictionary(Of Guid, String) = loginService.GetUserNames()

        'Translate dataset
        'Register the translators to the entity translator service
        Dim newTranslators As New List(Of IEntityTranslator)
        Dim translatorService As IEntityTranslatorService = WorkItem.Services.Get(Of IEntityTranslatorService)(True)

        'Create and register the dataset translator
        Dim translator As IEntityTranslator
        ' Every call registers new instances. The returned list is the only handle for removing
        ' them, so each call must be paired with RemoveTranslators.
        translator = New ModelDatsetTranslator(sessionID)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        'Create and register the ModelRx translator
        translator = New ModelRxTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        ' Create and register the ModProdContainer translator
        translator = New ModProdContainerTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        ' Create and register the ModRxPartProfile translator
        translator = New ModRXPartProfileTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        ' Create and register the ParticipantProfile translator
        translator = New ParticipantProfileTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        'Create and register the ProdContainerModel translator
        translator = New ProdContainerModelTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        'Create and register the FIRebateRateModel translator
        translator = New FIRebateRateModelTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        'Create and register the DetailProductModel translator
        translator = New DetailProductModelTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        'Create and register the UPCRebateRateModel translator
        translator = New UPCRebateRateModelTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        'Food Rule translators for Food Rules Dataset
        translator = New FoodRulePartProfileTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New FoodRuleProdTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New FoodRulesDatasetTranslator(sessionID)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New FoodRuleTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        translator = New ProductCategoryTranslator(stfp, userNames)
        newTranslators.Add(translator)
        translatorService.RegisterEntityTranslator(translator)

        Return newTranslators

    End Function

    ''' <summary>
    ''' Un-Registers the translators for this screen
    ''' </summary>
    ''' <param name="translators">A list of translators to un-register</param>
    Private Sub RemoveTranslators(ByVal translators As List(Of IEntityTranslator))

        Dim translatorService As IEntityTranslatorService = WorkItem.Services.Get(Of IEntityTranslatorService)(True)
        For Each translator As IEntityTranslator In translators
            ' Only the instances in the given list are removed. Translators registered by other
            ' screens stay on the service.
            translatorService.RemoveEntityTranslator(translator)
            translator = Nothing
        Next

    End Sub

#End Region

#End Region

End Class
