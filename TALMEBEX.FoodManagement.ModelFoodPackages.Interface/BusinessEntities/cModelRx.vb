' Models one food package: its name, sort number, effective and end dates, the counts of full,
' two-thirds and one-third FIs (with a separate set for formula), and two child lists of part
' profiles and product containers, each with a list of removed children. Editing screens fill the
' display and lookup properties (delivery type, proration flag, mixed-formula flag,
' ModelDatasetReference) before calling Validate, because the FI checks read them and look
' containers up through that dataset. The SetupProration methods derive the partial counts from a
' full count, and Validate then compares those counts with the containers' start FI numbers.
' CheckIfSaveNeeded and RemoveUnchanged walk the same four child lists to decide what must be
' saved. There are two CloneMe overloads: one makes an exact copy, and the other makes a fresh
' package that keeps the contents but gets new IDs and new dates.
Imports TALMEBEX.Infrastructure.[Interface]
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports TALMEBEX.Infrastructure.[Interface].WICExtensions
Imports System.Linq
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators


Namespace BusinessEntities
    ''' <summary>
    ''' Serializable, and marked for Enterprise Library self-validation, so the validator calls the
    ''' Validate method tagged SelfValidation. Most methods read the auto-property backing fields
    ''' such as _Name and _FullChecksNr directly, so overrides of those overridable properties are
    ''' not consulted there.
    ''' </summary>
    <Serializable()> _
    <HasSelfValidation()> _
    Public Class cModelRx
        Inherits cWICBusinessObject

        ''' <summary>
        ''' Defaults are set only when isNew is True; with False every field keeps its type default,
        ''' as with New(). A new package starts with the end date equal to the effective date, so
        ''' Validate reports error 9021 until a later end date is entered.
        ''' </summary>
        Public Sub New(ByVal isNew As Boolean)
            MyBase.New()
            If isNew Then
                _ID = Guid.NewGuid()
                _DisplaySeqNr = 0
                _Name = String.Empty
                _EffectiveDt = DateTimeOffset.Now
                _EffectiveDtDate = _EffectiveDt.Date
                _EndDt = DateTimeOffset.Now
                _EndDtDate = _EndDt.Date
            End If
        End Sub

        ''' <summary>
        ''' isNew is not read here; every field is always initialised, and the end date comes from
        ''' the caller instead of today.
        ''' </summary>
        Public Sub New(ByVal isNew As Boolean, ByVal defaultUPCPLUDate As DateTimeOffset)
            MyBase.New()
            _ID = Guid.NewGuid()
            _DisplaySeqNr = 0
            _Name = String.Empty
            _EffectiveDt = DateTimeOffset.Now
            _EffectiveDtDate = _EffectiveDt.Date
            _EndDt = defaultUPCPLUDate
            _EndDtDate = _EndDt.Date
        End Sub

        ''' <summary>
        ''' Builds a new package from this one, with a fresh ID, audit fields stamped with stfpID,
        ''' the effective date reset to now and the end date set to defaultUPCPLUEndDate. Only the
        ''' fields assigned below are carried over, so the deleted lists, ContractFormula, the
        ''' lookup strings and ModelDatasetReference start at their defaults on the copy.
        ''' </summary>
        Public Overridable Function CloneMe(ByVal stfpID As Guid, ByVal defaultUPCPLUEndDate As DateTimeOffset) As cModelRx

            Dim clonedModelRx As New cModelRx()
            ' The new ID must be set before the child loops below, because each child clone is
            ' given clonedModelRx.ID as its parent.
            clonedModelRx.ID = Guid.NewGuid()
            ' The insert and modify stamps both use the caller's ID and the current UTC time,
            ' because the copy counts as newly created.
            clonedModelRx.InsertStfpID = stfpID
            clonedModelRx.InsertDt = Date.UtcNow
            clonedModelRx.ModifyStfpID = stfpID
            clonedModelRx.ModifyDt = Date.UtcNow
            clonedModelRx.Name = Me._Name
            clonedModelRx.FullChecksNr = Me._FullChecksNr
            clonedModelRx.Partial2ChecksNr = Me._Partial2ChecksNr
            clonedModelRx.Partial1ChecksNr = Me._Partial1ChecksNr
            clonedModelRx.DisplaySeqNr = Me._DisplaySeqNr
            clonedModelRx.FullFormulaChecksNr = Me._FullFormulaChecksNr
            clonedModelRx.Partial2FormulaChecksNr = Me._Partial2FormulaChecksNr
            clonedModelRx.Partial1FormulaChecksNr = Me._Partial1FormulaChecksNr
            clonedModelRx.EffectiveDt = DateTimeOffset.Now
            clonedModelRx.EffectiveDtDate = clonedModelRx.EffectiveDt.Date
            ' Setting the AsSaved values equal to the new dates makes EffectiveDtToUse treat the
            ' copy as unedited, as long as the time zone offset of Now matches the local one.
            clonedModelRx.EffectiveDtAsSaved = clonedModelRx.EffectiveDt
            clonedModelRx.EndDt = defaultUPCPLUEndDate
            clonedModelRx.EndDtDate = clonedModelRx.EndDt.Date
            clonedModelRx.EndDtAsSaved = clonedModelRx.EndDt

            ' Each child clone receives the new parent ID and the staff ID. Removed children are
            ' not cloned.
            For Each cModRxPartProfile As cModRxPartProfile In Me._cModRXPartProfileList
                clonedModelRx.cModRXPartProfileList.Add(cModRxPartProfile.CloneMe(clonedModelRx.ID, stfpID))
            Next

            For Each cModProdContainer As cModProdContainer In Me._cModProdContainerList
                clonedModelRx.cModProdContainerList.Add(cModProdContainer.CloneMe(clonedModelRx.ID, stfpID))
            Next

            Return clonedModelRx

        End Function

        ''' <summary>
        ''' Returns the saved value, with its original offset, while the edited date still shows the
        ''' same local clock time. For example, saved 10:00 +00:00 viewed in a -05:00 zone gives
        ''' LocalDateTime 05:00; if EffectiveDt still reads 05:00 the saved value is returned, and
        ''' otherwise the edited one is.
        ''' </summary>
        Public ReadOnly Property EffectiveDtToUse() As DateTimeOffset
            Get
                If Me.EffectiveDt.DateTime = Me.EffectiveDtAsSaved.LocalDateTime Then
                    Return Me.EffectiveDtAsSaved
                Else
                    Return Me.EffectiveDt
                End If
            End Get
        End Property

        ''' <summary>
        ''' True as soon as any part profile has DefaultModelIn set; an empty profile list gives
        ''' False. Validate uses this to block ending a package that is still a default model.
        ''' </summary>
        Public Overridable ReadOnly Property UsedForPackageSwitching() As Boolean
            Get
                Dim isUsed As Boolean = False
                For Each partProf As cModRxPartProfile In Me.cModRXPartProfileList
                    If partProf.DefaultModelIn Then
                        isUsed = True
                        Exit For
                    End If
                Next
                Return isUsed
            End Get
        End Property

        Public Overridable ReadOnly Property DisplayUsedForPkgSwitching() As String
            Get
                If Me.UsedForPackageSwitching Then
                    Return "Yes"
                Else
                    Return "No"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Starts True, so a package counts as having a sort order until a caller clears the flag;
        ''' Validate then reports it as missing for active packages.
        ''' </summary>
        Private _sortOrderAssigned As Boolean = True
        Public Property SortOrderAssigned() As Boolean
            Get
                Return _sortOrderAssigned
            End Get
            Set(ByVal value As Boolean)
                _sortOrderAssigned = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns Nothing only when the number is 0 and no sort order is assigned; an
        ''' assigned 0 shows as "0". The setter never changes SortOrderAssigned.
        ''' </summary>
        Public Overridable Property DisplaySortOrderNr() As String
            Get
                If Me._DisplaySeqNr <= 0 AndAlso Not (_sortOrderAssigned) Then
                    Return Nothing
                End If

                Return Me._DisplaySeqNr.ToString("#0")
            End Get
            Set(ByVal value As String)

                ' Text that is not a whole number from 0 to 255, such as "1.5", "300", "-1" or
                ' Nothing, becomes 0.
                Dim seqNr As Byte
                ' TryParse accepts surrounding spaces, so " 7 " stores 7.
                If Byte.TryParse(value, seqNr) Then
                    Me._DisplaySeqNr = seqNr
                Else
                    'not a number set to zero.
                    Me._DisplaySeqNr = 0
                End If

            End Set
        End Property
        ''' <summary>
        ''' Three states: True adds " (Contract)" to the display name, False adds " (Non-Contract)",
        ''' and Nothing shows the bare name.
        ''' </summary>
        Private _contractFormula As Boolean? = Nothing

        Public Property ContractFormula() As Boolean?

            Get
                Return _contractFormula
            End Get
            Set(ByVal value As Boolean?)
                _contractFormula = value
            End Set
        End Property
        Public Overridable ReadOnly Property ModelRxDisplayNameAndContract As String
            Get
                ' In Visual Basic, Nothing equals String.Empty in this comparison, so a missing
                ' name also returns an empty string rather than just a suffix.
                If Me._Name = String.Empty Then
                    Return String.Empty
                End If

                If _contractFormula.HasValue Then
                    If CBool(_contractFormula) Then
                        Return Me._Name + " (Contract)"
                    Else
                        Return Me._Name + " (Non-Contract)"
                    End If
                Else
                    Return Me._Name
                End If

            End Get

        End Property

        Private _allModifiedDate As String
        Public Property AllModifiedDate() As String
            Get
                Return _allModifiedDate
            End Get
            Set(ByVal value As String)
                _allModifiedDate = value
            End Set
        End Property

        Private _allModifiedUserName As String
        Public Property AllModifiedUser() As String
            Get
                Return _allModifiedUserName
            End Get
            Set(ByVal value As String)
                _allModifiedUserName = value
            End Set
        End Property

        ''' <summary>
        ''' Compared with "EBT" in Validate; when it matches, every FI count and start FI check is
        ''' skipped.
        ''' </summary>
        Private _stateFoodDeliveryType As String
        Public Property StateFoodDeliveryType() As String
            Get
                Return _stateFoodDeliveryType
            End Get
            Set(ByVal value As String)
                _stateFoodDeliveryType = value
            End Set
        End Property

        ''' <summary>
        ''' Validate calls Trim and ToLower on this value for non-EBT active packages, so it must be
        ''' set first. "yes" means one set of FI counts covers formula and non-formula items alike.
        ''' </summary>
        Private _formulaMixedFIs As String
        Public Property FormulaMixedFIs() As String
            Get
                Return _formulaMixedFIs
            End Get
            Set(ByVal value As String)
                _formulaMixedFIs = value
            End Set
        End Property

        'hold a reference to the latest model.  
        'this is used for calculations.  So when a user adds a container, an item on the form
        'or whatever it pulls the requirements for that item using this dataset reference
        Private _modelDatasetReference As cModelDatsetEntity
        Public Property ModelDatasetReference() As cModelDatsetEntity
            Get
                Return _modelDatasetReference
            End Get
            Set(ByVal value As cModelDatsetEntity)
                _modelDatasetReference = value
            End Set
        End Property

        ''' <summary>
        ''' Read with ToLower in the first FI block and with IsEqual("YES") in the start FI block.
        ''' It must be set before Validate reaches either block.
        ''' </summary>
        Private _allowProration As String
        Public Property AllowProration() As String
            Get
                Return _allowProration
            End Get
            Set(ByVal value As String)
                _allowProration = value
            End Set
        End Property

        ''' <summary>
        ''' Adds results without throwing. Date checks run for every package; the remaining checks
        ''' depend on Status, which is derived from EndDt. Some branches stop at the first error
        ''' with Exit Sub, so later rules are not reported in that run.
        ''' </summary>
        <SelfValidation()> _
        Public Sub Validate(ByVal results As ValidationResults)
            ' A date still at its type default (Date Nothing, which is DateTime.MinValue) is
            ' treated as missing and gets error 9001.
            If Me.EffectiveDtDate = Nothing OrElse String.IsNullOrEmpty(Me.EffectiveDtDate.ToString) Then
                Dim entityNames As List(Of String) = New List(Of String)
                entityNames.Add("Effective Date")
                results.AddResult(New WICValidationResult(entityNames, "9001", Me, "Effective Date", Nothing, Nothing))
            End If

            If Me.EndDtDate = Nothing OrElse String.IsNullOrEmpty(Me.EndDtDate.ToString) Then
                Dim entityNames As List(Of String) = New List(Of String)
                entityNames.Add("End Date")
                results.AddResult(New WICValidationResult(entityNames, "9001", Me, "End Date", Nothing, Nothing))
            End If

            'validate the end date > effective date
            If Me.EffectiveDtDate >= Me.EndDtDate Then
                ' Equal dates also fail: an effective date of 2 March with an end date of 2 March
                ' gives error 9021.
                Dim entityNames As List(Of String) = New List(Of String)
                entityNames.Add("The End Date")
                entityNames.Add("the Effective Date")
                results.AddResult(New WICValidationResult(entityNames, "9021", Me, "End Date", Nothing, Nothing))
            End If
            'inactive packages only
            If Me.Status = "D" Then
                ' Only an ended package ("D") reaches this branch. It may not keep part profiles,
                ' and because any profile used for switching is also in that list, such a package
                ' gets both 31013 and 31014 before the method exits.
                If Me.cModRXPartProfileList.Count > 0 Then
                    Dim entityNames As List(Of String) = New List(Of String)
                    results.AddResult(New WICValidationResult(entityNames, "31013", Me, "Food Package", Nothing, Nothing))

                End If

                If Me.UsedForPackageSwitching = True Then
                    Dim entityNames As List(Of String) = New List(Of String)
                    results.AddResult(New WICValidationResult(entityNames, "31014", Me, "Food Package", Nothing, Nothing))
                    Exit Sub
                End If

            Else
                ' Active packages need a name that is not blank or only spaces, an assigned sort
                ' order, and at least one container (error 30011).
                If String.IsNullOrEmpty(Me._Name) OrElse String.IsNullOrEmpty(Me._Name.Trim) Then
                    Dim entityNames As List(Of String) = New List(Of String)
                    entityNames.Add("Name")
                    results.AddResult(New WICValidationResult(entityNames, "9001", Me, "Name", Nothing, Nothing))
                End If

                If _sortOrderAssigned = False Then
                    Dim entityNames As List(Of String) = New List(Of String)
                    entityNames.Add("Sort Order")
                    results.AddResult(New WICValidationResult(entityNames, "9001", Me, "Subcategory Number", Nothing, Nothing))
                End If

                If Me._cModProdContainerList.Count <= 0 Then
                    Dim entityNames As List(Of String) = New List(Of String)
                    results.AddResult(New WICValidationResult(entityNames, "30011", Me, "Food Package", Nothing, Nothing))
                End If

                ' The FI-count checks need ModelDatasetReference, because the container counts
                ' look each container up in it.
                If Not _stateFoodDeliveryType = "EBT" Then

                    ' The mixed mode checks only the ordinary counts, and only when at least one
                    ' found container is not a cash value voucher. Each count must be present and
                    ' above 0; the 2/3 and 1/3 counts are checked only when proration is allowed.
                    If _formulaMixedFIs.Trim.ToLower = "yes" Then


                        'full package check when Non cvv item in package.
                        If Me.NonCVVContainerCount() > 0 Then


                            If Not Me._FullChecksNr.HasValue OrElse Me._FullChecksNr.Value <= 0 Then
                                Dim entityNames As List(Of String) = New List(Of String)
                                entityNames.Add("Full Package FIs")
                                entityNames.Add("a Non-Cash Value Voucher Food Item")
                                results.AddResult(New WICValidationResult(entityNames, "9003", Me, "Food Package", Nothing, Nothing))
                            End If
                            If Me.AllowProration.ToLower = "yes" Then
                                If Me._Partial2ChecksNr Is Nothing OrElse Me._Partial2ChecksNr.Value <= 0 Then
                                    Dim entityNames As List(Of String) = New List(Of String)
                                    entityNames.Add("2/3 Package FIs")
                                    entityNames.Add("a Non-Cash Value Voucher Food Item")
                                    results.AddResult(New WICValidationResult(entityNames, "9003", Me, "Food Package", Nothing, Nothing))
                                End If

                                If Me._Partial1ChecksNr Is Nothing OrElse Me._Partial1ChecksNr.Value <= 0 Then
                                    Dim entityNames As List(Of String) = New List(Of String)
                                    entityNames.Add("1/3 Package FIs")
                                    entityNames.Add("a Non-Cash Value Voucher Food Item")
                                    results.AddResult(New WICValidationResult(entityNames, "9003", Me, "Food Package", Nothing, Nothing))
                                End If
                            End If


                        End If

                    Else
                        'this is the non formula part

                        'non formula item must have prorationvalues
                        If Me.NonFormulaNonCVVContainerCount() > 0 Then
                            ' In separate mode, non-formula items are checked against the ordinary
                            ' counts and formula or medical-food items against the formula counts.
                            ' A package that has both kinds must fill both sets.
                            If Not Me._FullChecksNr.HasValue OrElse Me._FullChecksNr.Value <= 0 Then
                                Dim entityNames As List(Of String) = New List(Of String)
                                entityNames.Add("Non-Formula Full Package FIs")
                                entityNames.Add("a Non-Cash Value Voucher Non-Formula Food Item")
                                results.AddResult(New WICValidationResult(entityNames, "9003", Me, "Food Package", Nothing, Nothing))
                            End If
                            If Me.AllowProration.ToLower = "yes" Then
                                If Me._Partial2ChecksNr Is Nothing OrElse Me._Partial2ChecksNr.Value <= 0 Then
                                    Dim entityNames As List(Of String) = New List(Of String)
                                    entityNames.Add("Non-Formula 2/3 Package FIs")
                                    entityNames.Add("a Non-Cash Value Voucher Non-Formula Food Item")
                                    results.AddResult(New WICValidationResult(entityNames, "9003", Me, "Food Package", Nothing, Nothing))
                                End If

                                If Me._Partial1ChecksNr Is Nothing OrElse Me._Partial1ChecksNr.Value <= 0 Then
                                    Dim entityNames As List(Of String) = New List(Of String)
                                    entityNames.Add("Non-Formula 1/3 Package FIs")
                                    entityNames.Add("a Non-Cash Value Voucher Non-Formula Food Item")
                                    results.AddResult(New WICValidationResult(entityNames, "9003", Me, "Food Package", Nothing, Nothing))
                                End If
                            End If

                        End If

                        If Me.FormulaNonCVVContainerCount() > 0 Then
                            'ok, so we have something here. Now we need a full formula check or part2formulacheck or part1 formula.
                            If Me._FullFormulaChecksNr Is Nothing OrElse Me._FullFormulaChecksNr.Value <= 0 Then
                                ' A missing formula count and a count of 0 give the same 9003
                                ' error.
                                Dim entityNames As List(Of String) = New List(Of String)
                                entityNames.Add("Formula Full Package FIs")
                                entityNames.Add("a Formula Food Item")
                                results.AddResult(New WICValidationResult(entityNames, "9003", Me, "Food Package", Nothing, Nothing))
                            End If

                            If Me.AllowProration.ToLower = "yes" Then


                                If Me._Partial2FormulaChecksNr Is Nothing OrElse Me._Partial2FormulaChecksNr.Value <= 0 Then
                                    Dim entityNames As List(Of String) = New List(Of String)
                                    entityNames.Add("Formula 2/3 Package FIs")
                                    entityNames.Add("a Formula Food Item")
                                    results.AddResult(New WICValidationResult(entityNames, "9003", Me, "Food Package", Nothing, Nothing))
                                End If


                                If Me._Partial1FormulaChecksNr Is Nothing OrElse Me._Partial1FormulaChecksNr.Value <= 0 Then
                                    Dim entityNames As List(Of String) = New List(Of String)
                                    entityNames.Add("Formula 1/3 Package FIs")
                                    entityNames.Add("a Formula Food Item")
                                    results.AddResult(New WICValidationResult(entityNames, "9003", Me, "Food Package", Nothing, Nothing))
                                End If


                            End If
                        End If

                    End If
                End If

                'if this is not for ebt.  if food delivery type is not ebt
                If Not _stateFoodDeliveryType = "EBT" Then
                    'make sure all the checks are filled in as they will be when the saving happens.
                    If Not Me.cModProdContainerList Is Nothing Then

                        ' Every container's start FI must fit inside the smallest FI count in use.
                        ' For example, full 6, 2/3 4 and 1/3 2 with proration give a minimum of 2,
                        ' so a start FI of 3 fails; without proration the minimum stays 6.
                        If Me.cModProdContainerList.Count > 0 Then
                            'make full be the default so we always have a starting point for comparison.
                            'then we know it is going to be larger than the largest value for a container.
                            Dim myMinimumNrOfChecks As Byte = 1
                            ' With no full count, the minimum falls back to 1.
                            If Me._FullChecksNr.HasValue Then
                                myMinimumNrOfChecks = Me.FullChecksNr.Value
                            End If

                            ' The partial counts lower the minimum only when proration is on and
                            ' the count has a value; they are never used to raise it.
                            If Me.AllowProration.IsEqual("YES") Then

                                If Me._Partial2ChecksNr.HasValue Then
                                    If Me._Partial2ChecksNr.Value < myMinimumNrOfChecks Then
                                        myMinimumNrOfChecks = Me._Partial2ChecksNr.Value
                                    End If
                                End If

                                If Me._Partial1ChecksNr.HasValue Then
                                    If Me.Partial1ChecksNr.Value < myMinimumNrOfChecks Then
                                        myMinimumNrOfChecks = Me._Partial1ChecksNr.Value
                                    End If
                                End If
                            End If
                            'in case partial checks are higher than the full checks - we should always compare to the minimum checks.
                            For Each myCon As cModProdContainer In Me.cModProdContainerList
                                'always check for the minimum checks nr and if this is inside all the product md containers
                                If myCon.StartFINr.HasValue Then
                                    ' Containers without a start FI are skipped. The first one
                                    ' past the minimum adds 31040 and ends validation, so later
                                    ' containers are not reported.
                                    If myCon.StartFINr.Value > myMinimumNrOfChecks Then
                                        Dim entityNames As List(Of String) = New List(Of String)
                                        entityNames.Add("no data")

                                        results.AddResult(New WICValidationResult(entityNames, "31040", Me, "Food Package", Nothing, Nothing))
                                        Exit Sub
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End Sub



        ''' <summary>
        ''' Sets the full count and derives the partial counts by ordinary rounding of two-thirds
        ''' and one-third of it. For example, 4 gives 3 and 1, and 5 gives 3 and 2. A third of a
        ''' whole number never ends in .5, so how midpoints are rounded does not matter here.
        ''' </summary>
        Public Sub SetupProrationFI(ByVal bytVal As Byte)
            Me._FullChecksNr = bytVal
            If _FullChecksNr.HasValue Then
                ' Byte times 2 widens to Integer and the / gives a Double, so 255 * 2 does not
                ' overflow. The rounded results are at most 170 and 85, which fit in
                ' Convert.ToByte.
                Dim decpartial2 As New Decimal((_FullChecksNr.Value * 2) / 3)
                Dim decpartial1 As New Decimal((_FullChecksNr.Value / 3))
                'partial2 = round all 
                Me._Partial2ChecksNr = Convert.ToByte(Math.Round(decpartial2))
                'partial1 = round all
                Me._Partial1ChecksNr = Convert.ToByte(Math.Round(decpartial1))
                ' Keeps the 1/3 count at least 1 for any non-zero full count: 1 gives 1 and 0
                ' before this step, then 1 and 1. A full count of 0 leaves both partials at 0.
                If Me._Partial1ChecksNr.Value < 1 And Me._FullChecksNr.Value > 0 Then
                    Me._Partial1ChecksNr = 1
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same derivation as SetupProrationFI, applied to the formula counts: 2 gives 1 and 1
        ''' (0.667 rounds up, 0.667 is... the 1/3 value 0.667 rounds to 1), and 7 gives 5 and 2.
        ''' </summary>
        Public Sub SetupProrationFormulaFI(ByVal bytVal As Byte)
            Me._FullFormulaChecksNr = bytVal
            If _FullFormulaChecksNr.HasValue Then
                Dim decpartial2 As New Decimal((_FullFormulaChecksNr.Value * 2) / 3)
                Dim decpartial1 As New Decimal((_FullFormulaChecksNr.Value / 3))
                'partial2 = round all 
                Me._Partial2FormulaChecksNr = Convert.ToByte(Math.Round(decpartial2))
                'partial1 = round all
                Me._Partial1FormulaChecksNr = Convert.ToByte(Math.Round(decpartial1))
                If Me._Partial1FormulaChecksNr.Value < 1 And Me._FullFormulaChecksNr.Value > 0 Then
                    Me._Partial1FormulaChecksNr = 1
                End If
            End If
        End Sub
        ''' <summary>
        ''' EBT packages get 1 for each ordinary count. The formula counts are left as they are, and
        ''' Validate skips FI checks for EBT.
        ''' </summary>
        Public Sub SetupProrationEBT()
            Me._FullChecksNr = 1
            Me._Partial1ChecksNr = 1
            Me._Partial2ChecksNr = 1
        End Sub

        ''' <summary>
        ''' Orders containers by CompareFoodItemsByCtgNrAndName; this changes the list in place.
        ''' </summary>
        Public Sub SortContainerFoodItems()
            Me._cModProdContainerList.Sort(AddressOf CompareFoodItemsByCtgNrAndName)
        End Sub

        ''' <summary>
        ''' Nothing entries sort first. Otherwise containers go by ascending CategoryNr, then by
        ''' name with both names lower-cased, so case does not split items apart. Name must not be
        ''' Nothing when the category numbers are equal, since ToLower is called on it.
        ''' </summary>
        Public Function CompareFoodItemsByCtgNrAndName(ByVal x As cModProdContainer, ByVal y As cModProdContainer) As Integer

            If x Is Nothing Then
                If y Is Nothing Then
                    'both equal
                    Return 0
                Else
                    Return -1
                End If


            Else
                ' If x is not Nothing...
                '
                If y Is Nothing Then
                    ' ...and y is Nothing, then x is greater.
                    Return 1
                Else


                    Dim bGreaterThan As Boolean = False
                    Dim bLessthan As Boolean = False


                    bGreaterThan = (x.CategoryNr > y.CategoryNr)
                    bLessthan = (y.CategoryNr > x.CategoryNr)
                    ' Equal category numbers fall through to the name comparison. Equal names
                    ' return 0, so those containers have no defined order between them.
                    If bGreaterThan = True Then
                        Return 1
                    ElseIf bLessthan = True Then
                        Return -1
                    Else
                        'the category nrs are the same so now sort by name
                        bGreaterThan = (x.Name.ToLower > y.Name.ToLower)
                        bLessthan = (y.Name.ToLower > x.Name.ToLower)
                        If bGreaterThan = True Then
                            Return 1
                        ElseIf bLessthan = True Then
                            Return -1
                        Else
                            Return 0
                        End If

                    End If

                End If
            End If

        End Function

        ''' <summary>
        ''' Counts containers whose PCon_ID is found in ModelDatasetReference and that are not
        ''' flagged as cash value vouchers. A container missing from the dataset is not counted, and
        ''' a voucher flag of Nothing counts as not a voucher.
        ''' </summary>
        Private Function NonCVVContainerCount() As Integer
            Dim myNonCVVCount As Integer = 0
            For Each myModProdContainer As cModProdContainer In Me.cModProdContainerList

                ' ModelDatasetReference must be set before this runs; it is dereferenced once for
                ' each container.
                Dim myContainerTemp As cProdContainerModel = Me.ModelDatasetReference.GetContainer(myModProdContainer.PCon_ID)
                If Not myContainerTemp Is Nothing Then
                    If myContainerTemp.CashValueVoucherIn.HasValue Then
                        If myContainerTemp.CashValueVoucherIn.Value Then
                            Continue For
                        End If
                    End If

                    myNonCVVCount = myNonCVVCount + 1
                End If

            Next
            Return myNonCVVCount


        End Function

        ''' <summary>
        ''' Counts found, non-voucher containers that are formula or medical food. A medical-food
        ''' flag of Nothing does not count as medical food.
        ''' </summary>
        Private Function FormulaNonCVVContainerCount() As Integer
            Dim myNonCVVCount As Integer = 0
            For Each myModProdContainer As cModProdContainer In Me.cModProdContainerList

                Dim myContainerTemp As cProdContainerModel = Me.ModelDatasetReference.GetContainer(myModProdContainer.PCon_ID)
                If Not myContainerTemp Is Nothing Then
                    'exclude cvv
                    If myContainerTemp.CashValueVoucherIn.HasValue Then
                        If myContainerTemp.CashValueVoucherIn.Value Then
                            Continue For
                        End If
                    End If
                    ' The formula and medical-food tests mirror those in
                    ' NonFormulaNonCVVContainerCount, so each found non-voucher container lands in
                    ' exactly one of the two counts.
                    If Not myContainerTemp.FormulaIn Then

                        If Not myContainerTemp.MedicalFoodIn.HasValue Then
                            Continue For
                        End If
                        If Not myContainerTemp.MedicalFoodIn.Value Then
                            Continue For
                        End If

                    End If
                    myNonCVVCount = myNonCVVCount + 1
                End If

            Next
            Return myNonCVVCount

        End Function

        ''' <summary>
        ''' Counts found, non-voucher containers that are neither formula nor medical food; it is
        ''' the complement of FormulaNonCVVContainerCount over the same containers.
        ''' </summary>
        Private Function NonFormulaNonCVVContainerCount() As Integer
            Dim myNonCVVCount As Integer = 0
            For Each myModProdContainer As cModProdContainer In Me.cModProdContainerList

                Dim myContainerTemp As cProdContainerModel = Me.ModelDatasetReference.GetContainer(myModProdContainer.PCon_ID)
                If Not myContainerTemp Is Nothing Then
                    'exclude cvv
                    If myContainerTemp.CashValueVoucherIn.HasValue Then
                        If myContainerTemp.CashValueVoucherIn.Value Then
                            Continue For
                        End If
                    End If
                    If Not myContainerTemp.FormulaIn Then
                        'exclude medical foods
                        If myContainerTemp.MedicalFoodIn.HasValue Then
                            If myContainerTemp.MedicalFoodIn.Value Then
                                Continue For
                            End If
                        End If

                    Else
                        'exclude formula items
                        Continue For
                    End If
                    myNonCVVCount = myNonCVVCount + 1
                End If

            Next
            Return myNonCVVCount

        End Function

#Region "Object Properties"
        ''' <summary>
        ''' Leaves every field at its type default; the CloneMe overloads use this and then assign
        ''' every value themselves.
        ''' </summary>
        Public Sub New()
            MyBase.New()


        End Sub

        ''' <summary>
        ''' These auto-properties have the backing fields (_ID, _Name and so on) that the rest of
        ''' the class reads and writes directly.
        ''' </summary>
        Public Overridable Property ID As Guid

        Public Overridable Property Name() As String

        Public Overridable Property FullChecksNr() As Byte?

        Public Overridable Property Partial2ChecksNr() As Byte?

        Public Overridable Property Partial1ChecksNr() As Byte?

        Public Overridable Property DisplaySeqNr() As Byte

        Public Overridable Property InsertStfpID() As Guid

        Public Overridable Property InsertDt() As Date

        Public Overridable Property ModifyStfpID() As Guid

        Public Overridable Property ModifyDt() As Date

        Public Overridable Property FullFormulaChecksNr() As Byte?

        Public Overridable Property Partial2FormulaChecksNr() As Byte?

        Public Overridable Property Partial1FormulaChecksNr() As Byte?

        Public Overridable Property EffectiveDt() As DateTimeOffset

        Public Overridable Property EffectiveDtAsSaved() As DateTimeOffset

        Public Overridable Property EffectiveDtDate() As Date

        Private _status As String = String.Empty
        ''' <summary>
        ''' Recomputed on every read from today's local date, so a package turns from "A" to "D"
        ''' without any edit. For example, an end date of 31 January reads "A" on 31 January and "D"
        ''' from 1 February.
        ''' </summary>
        Public ReadOnly Property Status() As String
            Get
                ' EndDt.Date takes the calendar date of the offset's own clock time, not of the
                ' local conversion.
                If Date.Now.Date <= Me.EndDt.Date Then
                    _status = "A"
                Else
                    _status = "D"
                End If

                Return _status

            End Get

        End Property

        Public Overridable Property EndDt() As DateTimeOffset

        Public Overridable Property EndDtAsSaved() As DateTimeOffset

        Public Overridable Property EndDtDate() As Date

#End Region

#Region "ClientCollections"

        ''' <summary>
        ''' Live child lists, created empty for every instance. Validate, the counting helpers and
        ''' the save checks iterate them.
        ''' </summary>
        Public Overridable Property cModRXPartProfileList() As ClientList(Of cModRxPartProfile) = New ClientList(Of cModRxPartProfile)

        ''' <summary>
        ''' The deleted lists hold removed children until they are saved. Any entry here makes
        ''' CheckIfSaveNeeded return True.
        ''' </summary>
        Public Overridable Property cModRXPartProfileDeletedList() As ClientList(Of cModRxPartProfile) = New ClientList(Of cModRxPartProfile)

        Public Overridable Property cModProdContainerList() As ClientList(Of cModProdContainer) = New ClientList(Of cModProdContainer)

        Public Overridable Property cModProdContainerDeletedList() As ClientList(Of cModProdContainer) = New ClientList(Of cModProdContainer)

#End Region

        ''' <summary>
        ''' True if this package is new or changed, or if any child or deleted child needs saving.
        ''' Each loop stops at the first child that needs saving, and a loop is skipped once the
        ''' answer is already True.
        ''' </summary>
        Public Overridable Function CheckIfSaveNeeded() As Boolean
            Dim isSaveNeeded As Boolean = (Me.isNew OrElse Me.isChanged)

            If isSaveNeeded = False Then
                For Each partProf As cModRxPartProfile In _cModRXPartProfileList
                    isSaveNeeded = partProf.CheckIfSaveNeeded()
                    If isSaveNeeded Then Exit For
                Next
            End If
            ' A non-empty deleted list alone forces a save, even when nothing else changed.
            isSaveNeeded = isSaveNeeded OrElse _cModRXPartProfileDeletedList.Count > 0
            If isSaveNeeded = False Then
                For Each modProdCon As cModProdContainer In _cModProdContainerList
                    isSaveNeeded = modProdCon.CheckIfSaveNeeded()
                    If isSaveNeeded Then Exit For
                Next
            End If
            isSaveNeeded = isSaveNeeded OrElse _cModProdContainerDeletedList.Count > 0
            Return isSaveNeeded
        End Function

        ''' <summary>
        ''' Prunes children that report themselves unchanged, disposing each one removed. It returns
        ''' True only when this package is neither new nor changed and nothing at all is left in the
        ''' four lists.
        ''' </summary>
        Public Overridable Function RemoveUnchanged() As Boolean
            Dim isTotallyUnchanged As Boolean = Not (Me.isNew OrElse Me.isChanged)
            Dim index As Integer = 0
            'remove children before removing this object
            While index <= Me._cModRXPartProfileList.Count - 1
                ' The index advances only when an item stays, because RemoveAt shifts the next
                ' item into the current slot.
                If Me._cModRXPartProfileList(index).RemoveUnchanged() Then
                    Dim removedObject As cModRxPartProfile = Me._cModRXPartProfileList(index)
                    Me._cModRXPartProfileList.RemoveAt(index)
                    removedObject.Dispose()
                Else
                    index = index + 1
                    isTotallyUnchanged = False
                End If
            End While

            index = 0
            While index <= Me._cModRXPartProfileDeletedList.Count - 1
                ' A deleted child that was never saved (isNew) has nothing to delete, so it is
                ' dropped. Any other deleted child stays and marks the package as changed.
                If Me._cModRXPartProfileDeletedList(index).isNew Then
                    Dim removedObject As cModRxPartProfile = Me._cModRXPartProfileDeletedList(index)
                    Me._cModRXPartProfileDeletedList.RemoveAt(index)
                    removedObject.Dispose()
                Else
                    index = index + 1
                    isTotallyUnchanged = False
                End If
            End While
            index = 0
            While index <= Me._cModProdContainerList.Count - 1
                If Me._cModProdContainerList(index).RemoveUnchanged() Then
                    Dim removedObject As cModProdContainer = Me._cModProdContainerList(index)
                    Me._cModProdContainerList.RemoveAt(index)
                    removedObject.Dispose()
                Else
                    index = index + 1
                    isTotallyUnchanged = False
                End If
            End While

            index = 0
            While index <= Me._cModProdContainerDeletedList.Count - 1
                If Me._cModProdContainerDeletedList(index).isNew Then
                    Dim removedObject As cModProdContainer = Me._cModProdContainerDeletedList(index)
                    Me._cModProdContainerDeletedList.RemoveAt(index)
                    removedObject.Dispose()
                Else
                    index = index + 1
                    isTotallyUnchanged = False
                End If
            End While
            ' An empty package that is itself unchanged returns True, so the caller may drop it as
            ' well.
            Return isTotallyUnchanged
        End Function
        ''' <summary>
        ''' Makes an exact copy, keeping the same ID, audit stamps and dates; children are copied
        ''' through their own CloneMe(). The deleted lists and the display and lookup properties are
        ''' not copied.
        ''' </summary>
        Public Overridable Function CloneMe() As cModelRx

            Dim clonedModelRx As New cModelRx()
            clonedModelRx.ID = Me._ID
            clonedModelRx.Name = Me._Name
            clonedModelRx.FullChecksNr = Me._FullChecksNr
            clonedModelRx.Partial2ChecksNr = Me._Partial2ChecksNr
            clonedModelRx.Partial1ChecksNr = Me._Partial1ChecksNr
            clonedModelRx.DisplaySeqNr = Me._DisplaySeqNr
            clonedModelRx.InsertStfpID = Me._InsertStfpID
            clonedModelRx.InsertDt = Me._InsertDt
            clonedModelRx.ModifyStfpID = Me._ModifyStfpID
            clonedModelRx.ModifyDt = Me._ModifyDt
            clonedModelRx.FullFormulaChecksNr = Me._FullFormulaChecksNr
            clonedModelRx.Partial2FormulaChecksNr = Me._Partial2FormulaChecksNr
            clonedModelRx.Partial1FormulaChecksNr = Me._Partial1FormulaChecksNr
            clonedModelRx.EffectiveDt = Me._EffectiveDt
            clonedModelRx.EffectiveDtAsSaved = Me._EffectiveDtAsSaved
            clonedModelRx.EffectiveDtDate = Me._EffectiveDtDate
            clonedModelRx.EndDt = Me._EndDt
            clonedModelRx.EndDtAsSaved = Me._EndDtAsSaved
            clonedModelRx.EndDtDate = Me._EndDtDate

            For Each cModRxPartProfile As cModRxPartProfile In Me._cModRXPartProfileList
                clonedModelRx.cModRXPartProfileList.Add(cModRxPartProfile.CloneMe())
            Next

            For Each cModProdContainer As cModProdContainer In Me._cModProdContainerList
                clonedModelRx.cModProdContainerList.Add(cModProdContainer.CloneMe())
            Next

            Return clonedModelRx

        End Function


    End Class
End Namespace
