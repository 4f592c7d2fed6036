Imports System
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators


Namespace BusinessEntities

    ''' <summary>
    ''' Container record with its rebate rates and detail products. Each child type has a live list
    ''' and a deleted list. The deleted lists count toward CheckIfSaveNeeded and are trimmed by
    ''' RemoveUnchanged, but CloneMe does not copy them.
    ''' </summary>
    <Serializable()> _
    <HasSelfValidation()> _
    Public Class cProdContainerModel
        Inherits cWICBusinessObject

        ''' <summary>
        ''' Within this class the ID is only stored and copied. CloneMe passes it to the copy
        ''' unchanged, so nothing here ever creates a new one.
        ''' </summary>
        Private _ID As System.Guid
        Private _Prod_ID As System.Guid
        ''' <summary>
        ''' A plain Decimal, so an unloaded record reads 0 here rather than having no value. Compare
        ''' the Nullable(Of Decimal) fields below, which can hold Nothing.
        ''' </summary>
        Private _UnitsPerContainerNr As Decimal
        Private _ContainerSizeCd As String
        Private _FIDc As String
        ''' <summary>
        ''' Nothing here means no value, which is distinct from 0. CloneMe copies the Nullable as it
        ''' stands, so a copy keeps the same has-value state.
        ''' </summary>
        Private _PreparedSizeNr As System.Nullable(Of Decimal)
        Private _OPCon_ID As System.Nullable(Of System.Guid)
        Private _OPCon_OptEquivalentRt As System.Nullable(Of Decimal)
        Private _MaxOverridePriceAmt As System.Nullable(Of Decimal)
        Private _MinOverridePriceAmt As System.Nullable(Of Decimal)
        Private _FC_ID As System.Guid
        Private _Name As String
        Private _SubCategoryNr As Short
        Private _UOMCd As String
        Private _FormulaTypeCd As String
        Private _InfantFoodIn As Boolean
        Private _AutoSplitAcrossFIIn As Boolean
        Private _CategoryNr As Byte
        Private _FormulaIn As Boolean
        ''' <summary>
        ''' These Nullable(Of Boolean) flags have three states: True, False and Nothing. A caller
        ''' testing them must handle Nothing as well as the two values.
        ''' </summary>
        Private _ExemptInfantFormulaIn As System.Nullable(Of Boolean)
        Private _MedicalFoodIn As System.Nullable(Of Boolean)
        Private _DirectShipCandidateIn As Boolean
        Private _PriceResendIn As Boolean
        Private _CashValueVoucherIn As System.Nullable(Of Boolean)
        Private _CombineAverageIn As Boolean
        Private _ProrateToZeroIn As Boolean
        Private _Prorate2Pct As Decimal
        Private _Prorate1Pct As Decimal
        Private _MinimumIssuanceNr As Decimal
        Private _MultiplierIssuanceNr As System.Nullable(Of Decimal)
        Private _DecimalBasedIssuanceCd As String
        ''' <summary>
        ''' Each of the five date groups from here on is held three ways: a DateTimeOffset, an
        ''' AsSaved DateTimeOffset and a plain DateTime. No member of this class copies one form
        ''' into another, so each must be set on its own.
        ''' </summary>
        Private _EffectiveDt As System.DateTimeOffset
        ''' <summary>
        ''' No member of this class reads any AsSaved value. They are only stored and passed on by
        ''' CloneMe.
        ''' </summary>
        Private _EffectiveDtAsSaved As System.DateTimeOffset
        ''' <summary>
        ''' Only StatusUponEffectiveDate reads this form. Status reads EffectiveDt instead, so the
        ''' two can disagree if only one of them is loaded.
        ''' </summary>
        Private _EffectiveDtDate As System.DateTime
        ''' <summary>
        ''' Both Status and StatusUponEffectiveDate read this DateTimeOffset form of the end, using
        ''' its own calendar date.
        ''' </summary>
        Private _EndDt As System.DateTimeOffset
        Private _EndDtAsSaved As System.DateTimeOffset
        ''' <summary>
        ''' Neither status member reads this DateTime form of the end. It is only stored and copied.
        ''' </summary>
        Private _EndDtDate As System.DateTime
        Private _ShortName As String
        ''' <summary>
        ''' Within this class, the Prod and Cat date groups are only stored and copied. No member
        ''' here reads them.
        ''' </summary>
        Private _ProdEffDt As System.DateTimeOffset
        Private _ProdEffDtAsSaved As System.DateTimeOffset
        Private _ProdEffDtDate As System.DateTime
        Private _ProdEdDt As System.DateTimeOffset
        Private _ProdEdDtAsSaved As System.DateTimeOffset
        Private _ProdEdDtDate As System.DateTime
        Private _ProdShortName As String
        Private _CatEffDt As System.DateTimeOffset
        Private _CatEffDtAsSaved As System.DateTimeOffset
        Private _CatEffDtDate As System.DateTime
        Private _CatEndDt As System.DateTimeOffset
        Private _CatEndDtAsSaved As System.DateTimeOffset
        Private _CatEndDtDate As System.DateTime

        ''' <summary>
        ''' These lists must not be set to Nothing through their properties, since
        ''' CheckIfSaveNeeded, RemoveUnchanged and CloneMe read them without a check.
        ''' </summary>
        Private _cFIRebateRateModelList As New ClientList(Of cFIRebateRateModel)
        ''' <summary>
        ''' Each instance gets its own empty list from the initializer. That is why a CloneMe copy
        ''' starts with no pending deletions.
        ''' </summary>
        Private _cFIRebateRateModelDeletedList As New ClientList(Of cFIRebateRateModel)
        ''' <summary>
        ''' RemoveUnchanged and CloneMe walk this list by position, and both keep the order of the
        ''' items that remain.
        ''' </summary>
        Private _cDetailProductModelList As New ClientList(Of cDetailProductModel)
        Private _cDetailProductModelDeletedList As New ClientList(Of cDetailProductModel)

        ''' <summary>
        ''' Blank when Name equals String.Empty. In VB a Nothing Name also compares equal, so it
        ''' gives blank too. Otherwise the sub-category is padded to three digits, so 7 and "Milk "
        ''' give "007 Milk". The pad is a minimum: 1234 prints in full and -5 gives "-005". A name
        ''' of only spaces is not blank here and gives "007 ".
        ''' </summary>
        Public Overridable ReadOnly Property EBTFoodItemName() As String
            Get

                If _Name = String.Empty Then
                    ' Assigning to the property's own name sets the getter's return value. Control
                    ' then falls through to End Get without an explicit Return.
                    EBTFoodItemName = String.Empty
                Else
                    ' This branch runs only when _Name is neither Nothing nor empty, because VB's
                    ' string equals treats Nothing as empty. That means Trim here never runs on
                    ' Nothing.
                    EBTFoodItemName = _SubCategoryNr.ToString("000") & " " & _Name.Trim
                End If

            End Get
        End Property

        ''' <summary>
        ''' "A" when today's local date lies between EffectiveDt and EndDt with both ends counted,
        ''' else "D". Each offset's own calendar date is used. An end of today still gives "A". An
        ''' EndDt left at its default falls in year 1 and always gives "D".
        ''' </summary>
        Public Overridable ReadOnly Property Status() As String
            Get
                ' Starts as active. Only the range check below can turn it into "D".
                Dim returnStatus As String = "A"

                ' A DateTimeOffset's .Date is the calendar day on its own clock, compared here
                ' with the machine's local date. OrElse skips the end test once the start lies in
                ' the future. With a start of yesterday and an end of tomorrow, neither side is
                ' true, so the result stays "A". An EffectiveDt left at its default falls in year
                ' 1 and never trips the start test.
                If _EffectiveDt.Date > Date.Today.Date OrElse _EndDt.Date < Date.Today.Date Then
                    returnStatus = "D"
                End If

                ' Only the two letters "A" and "D" are ever returned.
                Return returnStatus
            End Get

        End Property

        ''' <summary>
        ''' Same inclusive range test as Status, against a given day instead of today. The start is
        ''' read from EffectiveDtDate and the end from EndDt, so both must be loaded. Pass a date
        ''' with no time of day: with a time, the end day itself counts as past and gives "D".
        ''' </summary>
        Public Function StatusUponEffectiveDate(ByVal effectiveDate As Date) As String
            ' The same "A" default as Status, overturned only by the test below.
            Dim returnStatus As String = "A"

            ' The start is compared as a full DateTime, so any time of day on EffectiveDtDate
            ' counts. For example, a start of 09:00 on the given day against a midnight
            ' effectiveDate makes the start later, which gives "D" for that day.
            If _EffectiveDtDate > effectiveDate OrElse _EndDt.Date < effectiveDate Then
                returnStatus = "D"
            End If

            ' The result depends only on the argument and two stored fields. Nothing in the object
            ' changes.
            Return returnStatus
        End Function

        ''' <summary>
        ''' Like every setter in this class, it only stores the value. CheckIfSaveNeeded reads
        ''' isChanged, which no setter in this class touches.
        ''' </summary>
        Public Overridable Property ID() As System.Guid
            Get
                Return _ID
            End Get
            Set(ByVal value As System.Guid)
                _ID = value
            End Set
        End Property

        ''' <summary>
        ''' Within this class, Prod_ID is only stored and copied by CloneMe.
        ''' </summary>
        Public Overridable Property Prod_ID() As System.Guid
            Get
                Return _Prod_ID
            End Get
            Set(ByVal value As System.Guid)
                _Prod_ID = value
            End Set
        End Property

        Public Overridable Property UnitsPerContainerNr() As Decimal
            Get
                Return _UnitsPerContainerNr
            End Get
            Set(ByVal value As Decimal)
                _UnitsPerContainerNr = value
            End Set
        End Property

        Public Overridable Property ContainerSizeCd() As String
            Get
                Return _ContainerSizeCd
            End Get
            Set(ByVal value As String)
                _ContainerSizeCd = value
            End Set
        End Property

        Public Overridable Property FIDc() As String
            Get
                Return _FIDc
            End Get
            Set(ByVal value As String)
                _FIDc = value
            End Set
        End Property

        Public Overridable Property PreparedSizeNr() As System.Nullable(Of Decimal)
            Get
                Return _PreparedSizeNr
            End Get
            Set(ByVal value As System.Nullable(Of Decimal))
                _PreparedSizeNr = value
            End Set
        End Property

        Public Overridable Property OPCon_ID() As System.Nullable(Of System.Guid)
            Get
                Return _OPCon_ID
            End Get
            Set(ByVal value As System.Nullable(Of System.Guid))
                _OPCon_ID = value
            End Set
        End Property

        Public Overridable Property OPCon_OptEquivalentRt() As System.Nullable(Of Decimal)
            Get
                Return _OPCon_OptEquivalentRt
            End Get
            Set(ByVal value As System.Nullable(Of Decimal))
                _OPCon_OptEquivalentRt = value
            End Set
        End Property

        Public Overridable Property MaxOverridePriceAmt() As System.Nullable(Of Decimal)
            Get
                Return _MaxOverridePriceAmt
            End Get
            Set(ByVal value As System.Nullable(Of Decimal))
                _MaxOverridePriceAmt = value
            End Set
        End Property

        Public Overridable Property MinOverridePriceAmt() As System.Nullable(Of Decimal)
            Get
                Return _MinOverridePriceAmt
            End Get
            Set(ByVal value As System.Nullable(Of Decimal))
                _MinOverridePriceAmt = value
            End Set
        End Property

        Public Overridable Property FC_ID() As System.Guid
            Get
                Return _FC_ID
            End Get
            Set(ByVal value As System.Guid)
                _FC_ID = value
            End Set
        End Property

        ''' <summary>
        ''' EBTFoodItemName reads this value. Setting Nothing or "" makes that property blank.
        ''' </summary>
        Public Overridable Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        ''' <summary>
        ''' A Short, so its values run from -32768 to 32767. EBTFoodItemName prints it with at least
        ''' three digits.
        ''' </summary>
        Public Overridable Property SubCategoryNr() As Short
            Get
                Return _SubCategoryNr
            End Get
            Set(ByVal value As Short)
                _SubCategoryNr = value
            End Set
        End Property

        Public Overridable Property UOMCd() As String
            Get
                Return _UOMCd
            End Get
            Set(ByVal value As String)
                _UOMCd = value
            End Set
        End Property

        Public Overridable Property FormulaTypeCd() As String
            Get
                Return _FormulaTypeCd
            End Get
            Set(ByVal value As String)
                _FormulaTypeCd = value
            End Set
        End Property

        Public Overridable Property InfantFoodIn() As Boolean
            Get
                Return _InfantFoodIn
            End Get
            Set(ByVal value As Boolean)
                _InfantFoodIn = value
            End Set
        End Property

        Public Overridable Property AutoSplitAcrossFIIn() As Boolean
            Get
                Return _AutoSplitAcrossFIIn
            End Get
            Set(ByVal value As Boolean)
                _AutoSplitAcrossFIIn = value
            End Set
        End Property

        ''' <summary>
        ''' A Byte holds 0 to 255. Assigning a value outside that range through this Byte-typed
        ''' property fails the conversion rather than storing it.
        ''' </summary>
        Public Overridable Property CategoryNr() As Byte
            Get
                Return _CategoryNr
            End Get
            Set(ByVal value As Byte)
                _CategoryNr = value
            End Set
        End Property

        Public Overridable Property FormulaIn() As Boolean
            Get
                Return _FormulaIn
            End Get
            Set(ByVal value As Boolean)
                _FormulaIn = value
            End Set
        End Property

        Public Overridable Property ExemptInfantFormulaIn() As System.Nullable(Of Boolean)
            Get
                Return _ExemptInfantFormulaIn
            End Get
            Set(ByVal value As System.Nullable(Of Boolean))
                _ExemptInfantFormulaIn = value
            End Set
        End Property

        Public Overridable Property MedicalFoodIn() As System.Nullable(Of Boolean)
            Get
                Return _MedicalFoodIn
            End Get
            Set(ByVal value As System.Nullable(Of Boolean))
                _MedicalFoodIn = value
            End Set
        End Property

        Public Overridable Property DirectShipCandidateIn() As Boolean
            Get
                Return _DirectShipCandidateIn
            End Get
            Set(ByVal value As Boolean)
                _DirectShipCandidateIn = value
            End Set
        End Property

        Public Overridable Property PriceResendIn() As Boolean
            Get
                Return _PriceResendIn
            End Get
            Set(ByVal value As Boolean)
                _PriceResendIn = value
            End Set
        End Property

        Public Overridable Property CashValueVoucherIn() As System.Nullable(Of Boolean)
            Get
                Return _CashValueVoucherIn
            End Get
            Set(ByVal value As System.Nullable(Of Boolean))
                _CashValueVoucherIn = value
            End Set
        End Property

        Public Overridable Property CombineAverageIn() As Boolean
            Get
                Return _CombineAverageIn
            End Get
            Set(ByVal value As Boolean)
                _CombineAverageIn = value
            End Set
        End Property

        Public Overridable Property ProrateToZeroIn() As Boolean
            Get
                Return _ProrateToZeroIn
            End Get
            Set(ByVal value As Boolean)
                _ProrateToZeroIn = value
            End Set
        End Property

        ''' <summary>
        ''' Prorate2Pct and Prorate1Pct are plain Decimals that default to 0. No member of this
        ''' class reads or validates them.
        ''' </summary>
        Public Overridable Property Prorate2Pct() As Decimal
            Get
                Return _Prorate2Pct
            End Get
            Set(ByVal value As Decimal)
                _Prorate2Pct = value
            End Set
        End Property

        Public Overridable Property Prorate1Pct() As Decimal
            Get
                Return _Prorate1Pct
            End Get
            Set(ByVal value As Decimal)
                _Prorate1Pct = value
            End Set
        End Property

        Public Overridable Property MinimumIssuanceNr() As Decimal
            Get
                Return _MinimumIssuanceNr
            End Get
            Set(ByVal value As Decimal)
                _MinimumIssuanceNr = value
            End Set
        End Property

        Public Overridable Property MultiplierIssuanceNr() As System.Nullable(Of Decimal)
            Get
                Return _MultiplierIssuanceNr
            End Get
            Set(ByVal value As System.Nullable(Of Decimal))
                _MultiplierIssuanceNr = value
            End Set
        End Property

        Public Overridable Property DecimalBasedIssuanceCd() As String
            Get
                Return _DecimalBasedIssuanceCd
            End Get
            Set(ByVal value As String)
                _DecimalBasedIssuanceCd = value
            End Set
        End Property

        ''' <summary>
        ''' Status takes only the calendar day of this value, so its time of day and offset do not
        ''' change whether today counts.
        ''' </summary>
        Public Overridable Property EffectiveDt() As System.DateTimeOffset
            Get
                Return _EffectiveDt
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _EffectiveDt = value
            End Set
        End Property

        Public Overridable Property EffectiveDtAsSaved() As System.DateTimeOffset
            Get
                Return _EffectiveDtAsSaved
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _EffectiveDtAsSaved = value
            End Set
        End Property

        ''' <summary>
        ''' Setting this does not update EffectiveDt, and setting EffectiveDt does not update this.
        ''' Status and StatusUponEffectiveDate each see only their own form.
        ''' </summary>
        Public Overridable Property EffectiveDtDate() As System.DateTime
            Get
                Return _EffectiveDtDate
            End Get
            Set(ByVal value As System.DateTime)
                _EffectiveDtDate = value
            End Set
        End Property

        ''' <summary>
        ''' This is the end that both status members read. A status check on a record with no end
        ''' loaded gives "D".
        ''' </summary>
        Public Overridable Property EndDt() As System.DateTimeOffset
            Get
                Return _EndDt
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _EndDt = value
            End Set
        End Property

        Public Overridable Property EndDtAsSaved() As System.DateTimeOffset
            Get
                Return _EndDtAsSaved
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _EndDtAsSaved = value
            End Set
        End Property

        Public Overridable Property EndDtDate() As System.DateTime
            Get
                Return _EndDtDate
            End Get
            Set(ByVal value As System.DateTime)
                _EndDtDate = value
            End Set
        End Property

        Public Overridable Property ShortName() As String
            Get
                Return _ShortName
            End Get
            Set(ByVal value As String)
                _ShortName = value
            End Set
        End Property

        Public Overridable Property ProdEffDt() As System.DateTimeOffset
            Get
                Return _ProdEffDt
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _ProdEffDt = value
            End Set
        End Property

        Public Overridable Property ProdEffDtAsSaved() As System.DateTimeOffset
            Get
                Return _ProdEffDtAsSaved
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _ProdEffDtAsSaved = value
            End Set
        End Property

        Public Overridable Property ProdEffDtDate() As System.DateTime
            Get
                Return _ProdEffDtDate
            End Get
            Set(ByVal value As System.DateTime)
                _ProdEffDtDate = value
            End Set
        End Property

        Public Overridable Property ProdEdDt() As System.DateTimeOffset
            Get
                Return _ProdEdDt
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _ProdEdDt = value
            End Set
        End Property

        Public Overridable Property ProdEdDtAsSaved() As System.DateTimeOffset
            Get
                Return _ProdEdDtAsSaved
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _ProdEdDtAsSaved = value
            End Set
        End Property

        Public Overridable Property ProdEdDtDate() As System.DateTime
            Get
                Return _ProdEdDtDate
            End Get
            Set(ByVal value As System.DateTime)
                _ProdEdDtDate = value
            End Set
        End Property

        Public Overridable Property ProdShortName() As String
            Get
                Return _ProdShortName
            End Get
            Set(ByVal value As String)
                _ProdShortName = value
            End Set
        End Property

        Public Overridable Property CatEffDt() As System.DateTimeOffset
            Get
                Return _CatEffDt
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _CatEffDt = value
            End Set
        End Property

        Public Overridable Property CatEffDtAsSaved() As System.DateTimeOffset
            Get
                Return _CatEffDtAsSaved
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _CatEffDtAsSaved = value
            End Set
        End Property

        Public Overridable Property CatEffDtDate() As System.DateTime
            Get
                Return _CatEffDtDate
            End Get
            Set(ByVal value As System.DateTime)
                _CatEffDtDate = value
            End Set
        End Property

        Public Overridable Property CatEndDt() As System.DateTimeOffset
            Get
                Return _CatEndDt
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _CatEndDt = value
            End Set
        End Property

        Public Overridable Property CatEndDtAsSaved() As System.DateTimeOffset
            Get
                Return _CatEndDtAsSaved
            End Get
            Set(ByVal value As System.DateTimeOffset)
                _CatEndDtAsSaved = value
            End Set
        End Property

        Public Overridable Property CatEndDtDate() As System.DateTime
            Get
                Return _CatEndDtDate
            End Get
            Set(ByVal value As System.DateTime)
                _CatEndDtDate = value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores the list passed in, not a copy. Later changes made through either
        ''' reference appear in both. Passing Nothing leaves a Nothing field that the save checks
        ''' and CloneMe then read directly.
        ''' </summary>
        Public Overridable Property cFIRebateRateModelList() As ClientList(Of cFIRebateRateModel)
            Get
                Return _cFIRebateRateModelList
            End Get
            Set(ByVal value As ClientList(Of cFIRebateRateModel))
                _cFIRebateRateModelList = value
            End Set
        End Property

        ''' <summary>
        ''' RemoveUnchanged keeps only entries that are not flagged isNew here. CheckIfSaveNeeded
        ''' treats any entry at all as needing a save.
        ''' </summary>
        Public Overridable Property cFIRebateRateModelDeletedList() As ClientList(Of cFIRebateRateModel)
            Get
                Return _cFIRebateRateModelDeletedList
            End Get
            Set(ByVal value As ClientList(Of cFIRebateRateModel))
                _cFIRebateRateModelDeletedList = value
            End Set
        End Property

        Public Overridable Property cDetailProductModelList() As ClientList(Of cDetailProductModel)
            Get
                Return _cDetailProductModelList
            End Get
            Set(ByVal value As ClientList(Of cDetailProductModel))
                _cDetailProductModelList = value
            End Set
        End Property

        Public Overridable Property cDetailProductModelDeletedList() As ClientList(Of cDetailProductModel)
            Get
                Return _cDetailProductModelDeletedList
            End Get
            Set(ByVal value As ClientList(Of cDetailProductModel))
                _cDetailProductModelDeletedList = value
            End Set
        End Property

        ''' <summary>
        ''' True when this record or any child needs saving, or when either deleted list holds
        ''' anything. Each loop stops at the first child that needs saving.
        ''' </summary>
        Public Overridable Function CheckIfSaveNeeded() As Boolean

            ' The function's own name holds the running result. Each later step reads it to decide
            ' whether to keep looking.
            CheckIfSaveNeeded = isNew OrElse isChanged

            ' The loop assigns each child's answer rather than combining it, which holds only
            ' because it runs while the result is still False.
            If Not CheckIfSaveNeeded Then
                For Each wicBusObject As cFIRebateRateModel In _cFIRebateRateModelList
                    ' Each child answers through its own CheckIfSaveNeeded. What that covers is up
                    ' to the child type.
                    CheckIfSaveNeeded = wicBusObject.CheckIfSaveNeeded
                    ' Leaving early is safe, because the result cannot go back to False once it is
                    ' True.
                    If CheckIfSaveNeeded Then Exit For
                Next
            End If

            ' Any entry counts, new or not. After RemoveUnchanged, only entries not flagged isNew
            ' remain here.
            CheckIfSaveNeeded = CheckIfSaveNeeded OrElse _cFIRebateRateModelDeletedList.Count > 0

            ' Skipped once the result is True, for the same reason as the first loop.
            If Not CheckIfSaveNeeded Then
                For Each wicBusObject As cDetailProductModel In _cDetailProductModelList
                    CheckIfSaveNeeded = wicBusObject.CheckIfSaveNeeded
                    If CheckIfSaveNeeded Then Exit For
                Next
            End If

            ' This is the last step, so one pending detail deletion is enough to make the whole
            ' record need a save.
            CheckIfSaveNeeded = CheckIfSaveNeeded OrElse _cDetailProductModelDeletedList.Count > 0

        End Function

        ''' <summary>
        ''' Trims all four lists. It returns True only when this record is neither new nor changed
        ''' and every child was removed, so a True result also means all four lists are now empty.
        ''' Unlike CheckIfSaveNeeded, it goes through every list even after the result turns False.
        ''' Removed items are disposed, so callers must not keep references to them.
        ''' </summary>
        Public Overridable Function RemoveUnchanged() As Boolean

            ' The record's own flags set the starting value. The loops below can only turn it from
            ' True to False, never back.
            RemoveUnchanged = Not isNew AndAlso Not isChanged

            ' x is reused as the position for all four loops and reset to 0 before each one.
            Dim x As Integer = 0

            ' x advances only when an item is kept, because RemoveAt shifts the next item into
            ' slot x; advancing after a removal would skip it. Count is re-read on every pass, so
            ' the shrinking list ends the loop.
            While x <= _cFIRebateRateModelList.Count - 1
                ' The child's RemoveUnchanged also trims that child's own state before it answers.
                ' So calling this changes the children even when they are kept.
                If _cFIRebateRateModelList(x).RemoveUnchanged Then
                    ' With takes the reference before RemoveAt, so Dispose acts on the removed
                    ' item, not on the one that moves into slot x.
                    With _cFIRebateRateModelList(x)
                        _cFIRebateRateModelList.RemoveAt(x)
                        ' Dispose runs after the item is out of the list, so the list never holds
                        ' a disposed item.
                        .Dispose()
                    End With
                Else
                    x += 1
                    ' A kept child means something under this record still needs saving. The
                    ' result therefore stays False from here on.
                    RemoveUnchanged = False
                End If
            End While

            ' The index goes back to 0, since the deleted list is walked from its start.
            x = 0

            While x <= _cFIRebateRateModelDeletedList.Count - 1
                ' A deleted entry still flagged isNew is dropped and disposed. Entries not flagged
                ' isNew stay and keep the result False.
                If _cFIRebateRateModelDeletedList(x).isNew Then
                    ' Same capture-then-remove order as the live list: With holds the entry so
                    ' that Dispose reaches the removed one.
                    With _cFIRebateRateModelDeletedList(x)
                        _cFIRebateRateModelDeletedList.RemoveAt(x)
                        .Dispose()
                    End With
                Else
                    x += 1
                    RemoveUnchanged = False
                End If
            End While

            ' The index goes back to 0 for the detail product list.
            x = 0

            ' Same index rule as the rebate rate loop: x moves only past kept items.
            While x <= _cDetailProductModelList.Count - 1
                If _cDetailProductModelList(x).RemoveUnchanged Then
                    With _cDetailProductModelList(x)
                        _cDetailProductModelList.RemoveAt(x)
                        .Dispose()
                    End With
                Else
                    x += 1
                    RemoveUnchanged = False
                End If
            End While
            ' The index goes back to 0 for the last list.
            x = 0
            While x <= _cDetailProductModelDeletedList.Count - 1
                ' As with the rebate rate deleted list, the test reads isNew directly rather than
                ' calling the child's RemoveUnchanged.
                If _cDetailProductModelDeletedList(x).isNew Then
                    With _cDetailProductModelDeletedList(x)
                        _cDetailProductModelDeletedList.RemoveAt(x)
                        .Dispose()
                    End With
                Else
                    x += 1
                    ' This is the last place the result can change. Whatever it is after this loop
                    ' is what the caller gets.
                    RemoveUnchanged = False
                End If
            End While

        End Function

        ''' <summary>
        ''' Copies every field, including ID, so the copy stands for the same record rather than a
        ''' new one. Child lists receive each child's CloneMe result in the same order.
        ''' </summary>
        Public Overridable Function CloneMe() As cProdContainerModel

            ' The new instance's deleted lists are the empty ones its field initializers create.
            Dim tempcProdContainerModel As New cProdContainerModel

            ' The copy is always a plain cProdContainerModel, even when CloneMe runs on a derived
            ' type. Values go in through the Overridable setters of that base type.
            tempcProdContainerModel.ID = Me._ID
            tempcProdContainerModel.Prod_ID = Me._Prod_ID
            tempcProdContainerModel.UnitsPerContainerNr = Me._UnitsPerContainerNr
            tempcProdContainerModel.ContainerSizeCd = Me._ContainerSizeCd
            tempcProdContainerModel.FIDc = Me._FIDc
            tempcProdContainerModel.PreparedSizeNr = Me._PreparedSizeNr
            tempcProdContainerModel.OPCon_ID = Me._OPCon_ID
            tempcProdContainerModel.OPCon_OptEquivalentRt = Me._OPCon_OptEquivalentRt
            tempcProdContainerModel.MaxOverridePriceAmt = Me._MaxOverridePriceAmt
            tempcProdContainerModel.MinOverridePriceAmt = Me._MinOverridePriceAmt
            tempcProdContainerModel.FC_ID = Me._FC_ID
            ' Name and SubCategoryNr are both copied, so the copy's EBTFoodItemName matches this
            ' one's.
            tempcProdContainerModel.Name = Me._Name
            tempcProdContainerModel.SubCategoryNr = Me._SubCategoryNr
            tempcProdContainerModel.UOMCd = Me._UOMCd
            tempcProdContainerModel.FormulaTypeCd = Me._FormulaTypeCd
            tempcProdContainerModel.InfantFoodIn = Me._InfantFoodIn
            tempcProdContainerModel.AutoSplitAcrossFIIn = Me._AutoSplitAcrossFIIn
            tempcProdContainerModel.CategoryNr = Me._CategoryNr
            tempcProdContainerModel.FormulaIn = Me._FormulaIn
            tempcProdContainerModel.ExemptInfantFormulaIn = Me._ExemptInfantFormulaIn
            tempcProdContainerModel.MedicalFoodIn = Me._MedicalFoodIn
            tempcProdContainerModel.DirectShipCandidateIn = Me._DirectShipCandidateIn
            tempcProdContainerModel.PriceResendIn = Me._PriceResendIn
            tempcProdContainerModel.CashValueVoucherIn = Me._CashValueVoucherIn
            tempcProdContainerModel.CombineAverageIn = Me._CombineAverageIn
            tempcProdContainerModel.ProrateToZeroIn = Me._ProrateToZeroIn
            tempcProdContainerModel.Prorate2Pct = Me._Prorate2Pct
            tempcProdContainerModel.Prorate1Pct = Me._Prorate1Pct
            tempcProdContainerModel.MinimumIssuanceNr = Me._MinimumIssuanceNr
            tempcProdContainerModel.MultiplierIssuanceNr = Me._MultiplierIssuanceNr
            tempcProdContainerModel.DecimalBasedIssuanceCd = Me._DecimalBasedIssuanceCd
            ' All three forms of each date group are copied exactly as stored, so any mismatch
            ' between them carries over to the copy.
            tempcProdContainerModel.EffectiveDt = Me._EffectiveDt
            tempcProdContainerModel.EffectiveDtAsSaved = Me._EffectiveDtAsSaved
            tempcProdContainerModel.EffectiveDtDate = Me._EffectiveDtDate
            tempcProdContainerModel.EndDt = Me._EndDt
            tempcProdContainerModel.EndDtAsSaved = Me._EndDtAsSaved
            tempcProdContainerModel.EndDtDate = Me._EndDtDate
            tempcProdContainerModel.ShortName = Me._ShortName
            tempcProdContainerModel.ProdEffDt = Me._ProdEffDt
            tempcProdContainerModel.ProdEffDtAsSaved = Me._ProdEffDtAsSaved
            tempcProdContainerModel.ProdEffDtDate = Me._ProdEffDtDate
            tempcProdContainerModel.ProdEdDt = Me._ProdEdDt
            tempcProdContainerModel.ProdEdDtAsSaved = Me._ProdEdDtAsSaved
            tempcProdContainerModel.ProdEdDtDate = Me._ProdEdDtDate
            tempcProdContainerModel.ProdShortName = Me._ProdShortName
            tempcProdContainerModel.CatEffDt = Me._CatEffDt
            tempcProdContainerModel.CatEffDtAsSaved = Me._CatEffDtAsSaved
            tempcProdContainerModel.CatEffDtDate = Me._CatEffDtDate
            tempcProdContainerModel.CatEndDt = Me._CatEndDt
            tempcProdContainerModel.CatEndDtAsSaved = Me._CatEndDtAsSaved
            tempcProdContainerModel.CatEndDtDate = Me._CatEndDtDate

            ' Only the live lists are copied. Pending deletions stay with this instance, so the
            ' copy's CheckIfSaveNeeded can differ from this one's.
            For Each tmpcFIRebateRateModel As cFIRebateRateModel In Me._cFIRebateRateModelList
                ' Each child's own CloneMe decides what that child's copy keeps. The copy's list
                ' holds new objects, not this instance's children.
                tempcProdContainerModel.cFIRebateRateModelList.Add(tmpcFIRebateRateModel.CloneMe)
            Next

            For Each tmpcDetailProductModel As cDetailProductModel In Me._cDetailProductModelList
                ' Order is kept: the copy's detail list lines up with this list position by
                ' position.
                tempcProdContainerModel.cDetailProductModelList.Add(tmpcDetailProductModel.CloneMe)
            Next

            ' The returned object shares no list with this instance, so trimming or editing one
            ' leaves the other untouched.
            Return tempcProdContainerModel

        End Function

    End Class


End Namespace
