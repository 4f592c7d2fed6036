Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.FMViewModule.Constants
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.Infrastructure.Layout
Imports Microsoft.Practices.CompositeUI.SmartParts
Imports Microsoft.Practices.ObjectBuilder

''' <summary>
''' Model Food Package panel: browse the packages, edit a package's header and its food lines, add
''' packages and lines, remove lines and verify. The controls are filled by hand from the bound
''' package and write each change straight back to it; the lines grid only shows the lines, and the
''' line under it is edited in the panel below the grid.
''' </summary>
<SmartPart()> _
Partial Public Class ModelFoodPackageView
    Inherits BaseClass_Form
    Implements IModelFoodPackageView

    Private _presenter As ModelFoodPackageViewPresenter = Nothing
    Private _current As cModelRx = Nothing
    Private _food As cModProdContainer = Nothing
    ' True while the view fills its own controls, so their change events write nothing back.
    Private _loading As Boolean = False
    Private _readOnly As Boolean = False
    Private _filterIndex As Integer = 0
    Private _foodItemMember As String = "FIDc"
    Private ReadOnly _filters() As WICConstants.ModelRxListType = {WICConstants.ModelRxListType.CurrentRx, WICConstants.ModelRxListType.ExpiredRx, WICConstants.ModelRxListType.AllRx}

    Public Sub New()
        InitializeComponent()
        ' The form is hosted as a child panel inside a workspace.
        TopLevel = False
    End Sub

    <CreateNew()> _
    Public WriteOnly Property Presenter() As ModelFoodPackageViewPresenter
        Set(ByVal value As ModelFoodPackageViewPresenter)
            _presenter = value
            _presenter.View = Me
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        FormatInitialView()

        ' Loads the dataset and binds the first package through BindData.
        _presenter.OnViewReady()

        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        ' Get the security setting based on UnitOfWork, role and view
        Dim uaUnitAccess As IUnitAccess = _presenter.SetSecurity(ViewName)

        If uaUnitAccess IsNot Nothing Then
            _canAdd = uaUnitAccess.CanAdd
            _canEdit = uaUnitAccess.CanEdit
            _canDelete = uaUnitAccess.CanDelete
        Else ' No Access
            _canAdd = False
            _canEdit = False
            _canDelete = False
        End If

        ' Locks the editing controls unless edits are allowed.
        MakeReadOnly(_readOnly)

        MyBase.OnShown(e)
    End Sub

    ''' <summary>
    ''' Fields that do not apply under the state's settings are locked once: EBT counts are fixed at
    ''' 1 and have no Start FI, the partial fields need proration, and the formula counts apply only
    ''' when formula and non-formula FIs are not mixed.
    ''' </summary>
    Private Sub FormatInitialView()
        Dim isEBT As Boolean = _presenter.StateFoodDeliveryType = "EBT"
        Dim prorate As Boolean = _presenter.AllowProration.IsEqual("YES")
        Dim formulaCounts As Boolean = Not isEBT AndAlso Trim(_presenter.FormulaMixedFIs).ToLower <> "yes"

        txtFull.Enabled = Not isEBT
        txtPart2.Enabled = Not isEBT AndAlso prorate
        txtPart1.Enabled = Not isEBT AndAlso prorate
        txtFormulaFull.Enabled = formulaCounts
        txtFormulaPart2.Enabled = formulaCounts AndAlso prorate
        txtFormulaPart1.Enabled = formulaCounts AndAlso prorate
        txtQty2.Enabled = prorate
        txtQty1.Enabled = prorate
        lblStartFI.Visible = Not isEBT
        txtStartFI.Visible = Not isEBT
        colStartFI.Visible = Not isEBT
        If isEBT Then
            lblFoodItem.Text = "Subcategory"
            colFoodItem.HeaderText = "Subcategory"
            _foodItemMember = "EBTFoodItemName"
        End If
        cboFilter.SelectedIndex = _filterIndex
    End Sub

#Region "IModelFoodPackageView"

    Public Sub BindData() Implements IModelFoodPackageView.BindData
        BindData(0)
    End Sub

    Public Sub BindData(ByVal item As Guid) Implements IModelFoodPackageView.BindData
        ' A package hidden by the filter (for example an expired one asked for by another screen)
        ' is shown by switching to all packages.
        If IndexOfPackage(item) < 0 Then
            SetFilter(2) ' all packages
        End If
        BindData(Math.Max(0, IndexOfPackage(item)))
    End Sub

    Public Sub BindData(ByVal pos As Integer) Implements IModelFoodPackageView.BindData
        Dim packages As ClientList(Of cModelRx) = _presenter.SortedModelRxs
        If pos >= packages.Count Then pos = packages.Count - 1
        If pos < 0 AndAlso packages.Count > 0 Then pos = 0

        _loading = True
        If cboMonths.DataSource Is Nothing Then
            SetList(cboMonths, _presenter.ActiveOddEvenCodes, "LongDc", "AssignedCd")
        End If
        If cboPackage.DataSource IsNot packages Then
            SetList(cboPackage, packages, "Name", "ID")
        End If
        cboPackage.SelectedIndex = pos
        _presenter.RecPosModelRx = Math.Max(pos, 0)
        _current = If(pos < 0, Nothing, packages(pos))

        ' Header
        SetText(txtName, If(_current Is Nothing, "", _current.Name))
        If _current IsNot Nothing Then
            SetDate(dtpEffective, _current.EffectiveDtDate)
            SetDate(dtpEnd, _current.EndDtDate)
        End If
        SetText(txtSortOrder, If(_current Is Nothing, "", _current.DisplaySortOrderNr))
        ShowCounts()
        lblmodifiedDate.Text = If(_current Is Nothing, "", _current.AllModifiedDate)
        lblModifiedUser.Text = If(_current Is Nothing, "", _current.AllModifiedUser)

        _loading = False

        ' Food lines
        _food = Nothing
        ResetFoods(If(_current Is Nothing, New ClientList(Of cModProdContainer), _current.cModProdContainerList))
        ShowFood()

        ' Binding a package unlocks the screen again, while security allows edits.
        MakeReadOnly(False)
        WarnInactiveContainers()
    End Sub

    Public Sub MakeReadOnly(ByVal value As Boolean) Implements IModelFoodPackageView.MakeReadOnly
        _readOnly = value
        Dim locked As Boolean = value OrElse Not _canEdit
        grpHeader.Enabled = Not locked AndAlso _current IsNot Nothing
        btnAddLine.Enabled = grpHeader.Enabled
        grpFood.Enabled = Not locked AndAlso _food IsNot Nothing
        btnRemoveLine.Enabled = grpFood.Enabled AndAlso _canDelete
        btnNew.Enabled = _canAdd
        btnVerify.Enabled = _current IsNot Nothing
    End Sub

    Public ReadOnly Property CurrentBoundItem() As cModelRx Implements IModelFoodPackageView.CurrentBoundItem
        Get
            Return _current
        End Get
    End Property

    Public ReadOnly Property CurrentBoundFood() As cModProdContainer Implements IModelFoodPackageView.CurrentBoundFood
        Get
            Return _food
        End Get
    End Property

    Public ReadOnly Property EffectiveDate() As DateTime Implements IModelFoodPackageView.EffectiveDate
        Get
            Return If(_current Is Nothing, Today, _current.EffectiveDtDate)
        End Get
    End Property

    Public Sub SetFocus() Implements IModelFoodPackageView.SetFocus
        txtFocus.Focus()
        ' Focus leaving the line being edited checks it, as leaving its row does.
        CanLeaveFood()
    End Sub

    Public Sub PrepareToSave() Implements IModelFoodPackageView.PrepareToSave
        ' Save replaces the dataset, so nothing may stay bound to the old one.
        dgvFoods.EndEdit()
        ResetFoods(New ClientList(Of cModProdContainer))
        _loading = True
        cboPackage.DataSource = Nothing
        _current = Nothing
        _food = Nothing
        _loading = False
    End Sub

    Public Sub PrepareToClose() Implements IModelFoodPackageView.PrepareToClose
        PrepareToSave()
    End Sub

#End Region

#Region "Packages"

    Private Function IndexOfPackage(ByVal id As Guid) As Integer
        Return _presenter.SortedModelRxs.FindIndex(Function(p) p.ID = id)
    End Function

    Private Sub SetFilter(ByVal index As Integer)
        _filterIndex = index
        _loading = True
        cboFilter.SelectedIndex = index
        _loading = False
        _presenter.SetModelRxList(_filters(index))
    End Sub

    Private Sub cboFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFilter.SelectedIndexChanged
        If _loading OrElse _presenter Is Nothing OrElse _presenter.Data Is Nothing OrElse cboFilter.SelectedIndex = _filterIndex Then Return
        If Not CanLeaveFood() Then
            _loading = True
            cboFilter.SelectedIndex = _filterIndex
            _loading = False
            Return
        End If
        Dim id As Guid = If(_current Is Nothing, Guid.Empty, _current.ID)
        SetFilter(cboFilter.SelectedIndex)
        BindData(Math.Max(0, IndexOfPackage(id)))
    End Sub

    Private Sub cboPackage_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboPackage.SelectedIndexChanged
        If _loading OrElse cboPackage.SelectedIndex < 0 OrElse cboPackage.SelectedItem Is _current Then Return
        If CanLeaveFood() Then
            BindData(cboPackage.SelectedIndex)
        Else
            _loading = True
            cboPackage.SelectedIndex = _presenter.RecPosModelRx
            _loading = False
        End If
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNew.Click
        If Not CanLeaveFood() Then Return
        Dim modelRx As cModelRx = _presenter.CreateModelRx()
        ' A new package starts with a blank sort order, which the user must fill in.
        modelRx.SortOrderAssigned = False
        _presenter.Data.cModelRxList.Add(modelRx)
        _presenter.SetModelRxList(_filters(_filterIndex))
        BindData(modelRx.ID)
        txtName.Focus()
    End Sub

    ''' <summary>
    ''' Lists the bound package's lines whose container is not active on its effective date.
    ''' </summary>
    Private Sub WarnInactiveContainers()
        If _current Is Nothing Then Return
        Dim active As ClientList(Of cProdContainerModel) = _presenter.ActiveContainers
        Dim names As New List(Of String)
        For Each food As cModProdContainer In _current.cModProdContainerList
            Dim pConID As Guid = food.PCon_ID
            If pConID <> Guid.Empty AndAlso Not active.Exists(Function(c) c.ID = pConID) Then
                names.Add(food.Name)
            End If
        Next
        If names.Count > 0 Then
            _presenter.WarnInactiveOrExpiredProdContainers(names)
        End If
    End Sub

    Private Sub btnVerify_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVerify.Click
        _presenter.VerifyOneFoodPackage()
    End Sub

    Private Sub btnVerifyAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVerifyAll.Click
        _presenter.VerifyAllFoodPackages()
    End Sub

#End Region

#Region "Package header"

    Private Sub ShowCounts()
        SetText(txtFull, If(_current Is Nothing, "", ByteText(_current.FullChecksNr)))
        SetText(txtPart2, If(_current Is Nothing, "", ByteText(_current.Partial2ChecksNr)))
        SetText(txtPart1, If(_current Is Nothing, "", ByteText(_current.Partial1ChecksNr)))
        SetText(txtFormulaFull, If(_current Is Nothing, "", ByteText(_current.FullFormulaChecksNr)))
        SetText(txtFormulaPart2, If(_current Is Nothing, "", ByteText(_current.Partial2FormulaChecksNr)))
        SetText(txtFormulaPart1, If(_current Is Nothing, "", ByteText(_current.Partial1FormulaChecksNr)))
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtName.TextChanged
        If _loading OrElse _current Is Nothing Then Return
        _current.Name = txtName.Text
    End Sub

    Private Sub Date_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dtpEffective.ValueChanged, dtpEnd.ValueChanged
        If _loading OrElse _current Is Nothing Then Return
        ' The translator sends the offset value and the checks read the date, so both are set.
        If sender Is dtpEffective Then
            _current.EffectiveDtDate = dtpEffective.Value.Date
            _current.EffectiveDt = New DateTimeOffset(dtpEffective.Value.Date)
        Else
            _current.EndDtDate = dtpEnd.Value.Date
            _current.EndDt = New DateTimeOffset(dtpEnd.Value.Date)
        End If
    End Sub

    Private Sub txtSortOrder_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtSortOrder.TextChanged
        If _loading OrElse _current Is Nothing Then Return
        Dim value As Byte? = ToByte(txtSortOrder.Text)
        _current.SortOrderAssigned = value.HasValue
        _current.DisplaySortOrderNr = If(value.HasValue, value.Value.ToString, Nothing)
    End Sub

    Private Sub Count_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFull.TextChanged, txtPart2.TextChanged, txtPart1.TextChanged, txtFormulaFull.TextChanged, txtFormulaPart2.TextChanged, txtFormulaPart1.TextChanged
        If _loading OrElse _current Is Nothing Then Return
        Dim value As Byte? = ToByte(CType(sender, TextBox).Text)
        ' A full count derives its 2/3 and 1/3 counts.
        If sender Is txtFull AndAlso value.HasValue Then
            _current.SetupProrationFI(value.Value)
        ElseIf sender Is txtFull Then
            _current.FullChecksNr = value
        ElseIf sender Is txtPart2 Then
            _current.Partial2ChecksNr = value
        ElseIf sender Is txtPart1 Then
            _current.Partial1ChecksNr = value
        ElseIf sender Is txtFormulaFull AndAlso value.HasValue Then
            _current.SetupProrationFormulaFI(value.Value)
        ElseIf sender Is txtFormulaFull Then
            _current.FullFormulaChecksNr = value
        ElseIf sender Is txtFormulaPart2 Then
            _current.Partial2FormulaChecksNr = value
        Else
            _current.Partial1FormulaChecksNr = value
        End If
        _loading = True
        ShowCounts()
        _loading = False
    End Sub

    Private Sub grpHeader_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles grpHeader.Leave
        If _current Is Nothing Then Return
        _presenter.ValidatePkg(_current)
        ' The package list shows the name, which may have changed.
        If cboPackage.DataSource Is Nothing Then Return
        _loading = True
        CType(BindingContext(cboPackage.DataSource), CurrencyManager).Refresh()
        cboPackage.SelectedIndex = _presenter.RecPosModelRx
        _loading = False
    End Sub

#End Region

#Region "Food lines"

    ''' <summary>
    ''' Validates the line being left. An invalid line must stay current.
    ''' </summary>
    Private Function CanLeaveFood() As Boolean
        If _food Is Nothing OrElse _current Is Nothing OrElse Not _current.cModProdContainerList.Contains(_food) Then Return True
        _presenter.ValidateFoods(_food)
        Return _presenter.CurrentFoodRowValid
    End Function

    Private Sub bsFoods_PositionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles bsFoods.PositionChanged
        If _loading OrElse bsFoods.Current Is _food Then Return
        If CanLeaveFood() Then
            ShowFood()
        Else
            ' The grid is still moving its current row, so it is moved back afterwards.
            Dim keep As cModProdContainer = _food
            BeginInvoke(New MethodInvoker(Sub() bsFoods.Position = bsFoods.IndexOf(keep)))
        End If
    End Sub

    ''' <summary>
    ''' Fills the line panel from the grid's current line.
    ''' </summary>
    Private Sub ShowFood()
        _food = TryCast(bsFoods.Current, cModProdContainer)
        _loading = True
        If _food Is Nothing Then
            cboCategory.DataSource = Nothing
            cboFoodItem.DataSource = Nothing
            cboMonths.SelectedIndex = -1
            SetText(txtStartFI, "")
        Else
            SetList(cboCategory, _presenter.FoodCategoryActiveList, "Name", "ID")
            cboCategory.SelectedIndex = -1
            cboCategory.SelectedValue = _food.FC_ID
            LoadFoodItems()
            cboMonths.SelectedIndex = -1
            cboMonths.SelectedValue = If(_food.OddEvenCd, "")
            SetText(txtStartFI, ByteText(_food.StartFINr))
        End If
        ShowQuantities()
        _loading = False
        MakeReadOnly(_readOnly)
    End Sub

    ''' <summary>
    ''' The line's category's active containers; a line's own container is kept in the list even
    ''' when it is no longer active.
    ''' </summary>
    Private Sub LoadFoodItems()
        Dim items As ClientList(Of cProdContainerModel) = _presenter(_food.FC_ID)
        Dim pConID As Guid = _food.PCon_ID
        If Not items.Exists(Function(c) c.ID = pConID) Then
            items.AddRange(_presenter.Containers.FindAll(Function(c) c.ID = pConID))
        End If
        SetList(cboFoodItem, items, _foodItemMember, "ID")
        cboFoodItem.SelectedIndex = -1
        cboFoodItem.SelectedValue = pConID
    End Sub

    Private Sub ShowQuantities()
        SetText(txtQty, If(_food Is Nothing, "", _food.DisplayFullQuantity))
        SetText(txtQty2, If(_food Is Nothing, "", _food.DisplayPartial2Quantity))
        SetText(txtQty1, If(_food Is Nothing, "", _food.DisplayPartial1Quantity))
    End Sub

    ''' <summary>
    ''' Shows a new list of lines, or the bound list after lines were added or removed. The position
    ''' goes to the first line before, since Mono's grid reads the old position while it resets (and
    ''' before a line is removed, since the position must stay inside the list). Mono's grid shows no
    ''' values when it is bound before its source has a list, so it is bound here.
    ''' </summary>
    Private Sub ResetFoods(ByVal lines As ClientList(Of cModProdContainer))
        _loading = True
        ' Save's RemoveUnchanged may have cut the list under the grid: then no line is left at the
        ' old position to end an edit on, and moving there throws under Mono.
        If bsFoods.Position < bsFoods.Count Then bsFoods.Position = 0
        If lines Is Nothing Then
            bsFoods.ResetBindings(False)
        Else
            bsFoods.DataSource = lines
            dgvFoods.DataSource = bsFoods
        End If
        _loading = False
    End Sub

    Private Sub RefreshFood()
        _loading = True
        bsFoods.ResetCurrentItem()
        _loading = False
    End Sub

    Private Sub cboCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboCategory.SelectedIndexChanged
        If _loading OrElse _food Is Nothing OrElse cboCategory.SelectedIndex < 0 Then Return
        Dim categoryID As Guid = CType(cboCategory.SelectedValue, Guid)
        If categoryID = _food.FC_ID Then Return
        ' A new category clears the chosen container.
        _food.FC_ID = categoryID
        _food.PCon_ID = Guid.Empty
        _presenter.PopulateContainerFields(_food)
        _loading = True
        LoadFoodItems()
        _loading = False
        RefreshFood()
    End Sub

    Private Sub cboFoodItem_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFoodItem.SelectedIndexChanged
        If _loading OrElse _food Is Nothing OrElse cboFoodItem.SelectedIndex < 0 Then Return
        _food.PCon_ID = CType(cboFoodItem.SelectedValue, Guid)
        ' Copies the container's name, issuance rules and proration onto the line.
        _presenter.PopulateContainerFields(_food)
        If _presenter.AllowProration.IsEqual("YES") Then
            _food.SetupProration(_food.FullItemQt)
        End If
        _loading = True
        ShowQuantities()
        _loading = False
        RefreshFood()
    End Sub

    Private Sub cboMonths_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboMonths.SelectedIndexChanged
        If _loading OrElse _food Is Nothing OrElse cboMonths.SelectedIndex < 0 Then Return
        _food.OddEvenCd = CStr(cboMonths.SelectedValue)
        RefreshFood()
    End Sub

    Private Sub txtStartFI_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtStartFI.TextChanged
        If _loading OrElse _food Is Nothing Then Return
        _food.StartFINr = ToByte(txtStartFI.Text)
        RefreshFood()
    End Sub

    Private Sub Quantity_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtQty.TextChanged, txtQty2.TextChanged, txtQty1.TextChanged
        If _loading OrElse _food Is Nothing Then Return
        If sender Is txtQty Then
            _food.DisplayFullQuantity = txtQty.Text
            ' The full quantity derives the 2/3 and 1/3 quantities.
            If _presenter.AllowProration.IsEqual("YES") Then
                _food.SetupProration(_food.FullItemQt)
                _loading = True
                SetText(txtQty2, _food.DisplayPartial2Quantity)
                SetText(txtQty1, _food.DisplayPartial1Quantity)
                _loading = False
            End If
        ElseIf sender Is txtQty2 Then
            _food.DisplayPartial2Quantity = txtQty2.Text
        Else
            _food.DisplayPartial1Quantity = txtQty1.Text
        End If
        RefreshFood()
    End Sub

    Private Sub btnAddLine_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddLine.Click
        If _current Is Nothing OrElse Not CanLeaveFood() Then Return
        _current.cModProdContainerList.Add(_presenter.CreateModelProdContainer(_current.ID))
        ResetFoods(Nothing)
        _loading = True
        bsFoods.Position = bsFoods.Count - 1
        _loading = False
        ShowFood()
        cboCategory.Focus()
    End Sub

    Private Sub btnRemoveLine_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemoveLine.Click
        If _food Is Nothing OrElse Not _presenter.VerifyFoodMayBeDeleted(_food) OrElse Not _presenter.ConfirmDeletion(_food.Name) Then Return
        ResetFoods(Nothing)
        _current.cModProdContainerList.Remove(_food)
        ' A saved line must be deleted on the server; a new one is just dropped.
        If Not _food.isNew Then
            _current.cModProdContainerDeletedList.Add(_food)
        End If
        _presenter.ClearFoodErrors()
        ResetFoods(Nothing)
        ShowFood()
    End Sub

#End Region

#Region "Helpers"

    ' Sets the text only when it differs, so the caret of the box being typed in stays put.
    Private Shared Sub SetText(ByVal box As TextBox, ByVal text As String)
        If box.Text <> text Then box.Text = text
    End Sub

    Private Shared Sub SetDate(ByVal picker As DateTimePicker, ByVal value As Date)
        picker.Value = If(value < DateTimePicker.MinimumDateTime, DateTimePicker.MinimumDateTime, value)
    End Sub

    ' Setting a list's DataSource to Nothing clears its members, so they are set with each list.
    Private Shared Sub SetList(ByVal combo As ComboBox, ByVal list As Object, ByVal display As String, ByVal value As String)
        combo.DataSource = Nothing
        combo.DisplayMember = display
        combo.ValueMember = value
        combo.DataSource = list
    End Sub

    Private Shared Function ToByte(ByVal text As String) As Byte?
        Dim value As Byte
        If Byte.TryParse(text, value) Then Return value
        Return Nothing
    End Function

    Private Shared Function ByteText(ByVal value As Byte?) As String
        Return If(value.HasValue, value.Value.ToString, "")
    End Function

#End Region

End Class
