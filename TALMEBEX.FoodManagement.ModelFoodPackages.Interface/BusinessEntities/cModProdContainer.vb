' Represents one product-container line under a model record: a category, a food item, a full
' quantity and two partial quantities (2/3 and 1/3), and the rules for issuing them.
' DecimalBasedIssuanceCd sets the quantity step, and both the display properties and the checks
' read it. SetupProration turns a full quantity into the two partial quantities, using the
' proration percentages and the step code, so those values should be set before it is called.
' Validate is called by Enterprise Library self-validation and adds coded WICValidationResult
' entries to the results passed in. CloneMe copies the line under another model record.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports System.Collections.Generic
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

Namespace BusinessEntities
<Serializable()>
<HasSelfValidation>
Partial Public Class cModProdContainer
    Inherits cWICBusinessObject

    Const MONTHS_DEFAULT_ALL As String = "all"

    Public Overridable Property OPCon_ID As System.Guid?

    Public Overridable Property FC_ID As System.Guid
    Public Overridable Property CategoryNr As Byte
    Public Overridable Property Name As String
    Public Overridable Property CashValueVoucher As Boolean

    Private _stateFoodDeliveryType As String
    ''' <summary>
    ''' The value "EBT" changes Validate: Start FI is not checked, and a missing food item is
    ''' reported as "Subcategory" instead of "Food Item".
    ''' </summary>
    Public Property StateFoodDeliveryType As String
        Get
            Return _stateFoodDeliveryType
        End Get
        Set(value As String)
            _stateFoodDeliveryType = value
        End Set
    End Property

    ''' <summary>
    ''' When this is False, SetupProration raises any partial quantity that rounds to zero or below
    ''' up to the smallest step of the issuance code.
    ''' </summary>
    Public Property CombineAverageIn As Boolean
    Public Property ProrateToZeroIn As Boolean
    ''' <summary>
    ''' Prorate2Pct and Prorate1Pct are multipliers applied to the full quantity in SetupProration,
    ''' so 0.67 gives 67 percent of the full quantity.
    ''' </summary>
    Public Property Prorate2Pct As Decimal
    Public Property Prorate1Pct As Decimal
    ''' <summary>
    ''' A non-zero quantity below this value fails Validate with code 31035; a value of 0 never
    ''' triggers that check.
    ''' </summary>
    Public Property MinimumIssuanceNr As Decimal
    ''' <summary>
    ''' Null, or any value of 1 or less, turns the whole-multiple check (31037) in Validate off.
    ''' </summary>
    Public Property MultiplierIssuanceNr As Decimal?
    ''' <summary>
    ''' Validate checks Start FI only when this is above zero; it is also the upper limit for
    ''' StartFINr.
    ''' </summary>
    Public Property MaxStartFI As Byte
    ''' <summary>
    ''' Step codes handled here: "WHOL" whole units, "HALF", "QRTR", "TENS" tenths and "HUND"
    ''' hundredths. SetupProration rounds to the step, Validate enforces the HALF and QRTR steps,
    ''' and the Display properties choose their decimal places from the code.
    ''' </summary>
    Public Overridable Property DecimalBasedIssuanceCd As String
    ''' <summary>
    ''' The number of decimals follows the step code, so 2.5 shows as "2.50" under HUND or QRTR and
    ''' as "2.5" under TENS or HALF. Any other code, including WHOL and Nothing, uses the "##0"
    ''' pattern with no decimals.
    ''' </summary>
    Public Overridable Property DisplayFullQuantity As String
        Get
            Dim sQty As String
            Select Case DecimalBasedIssuanceCd
                Case "HUND", "QRTR"
                    sQty = _FullItemQt.ToString("##0.00")
                Case "TENS", "HALF"
                    sQty = _FullItemQt.ToString("##0.0")
                Case Else
                    sQty = _FullItemQt.ToString("##0")
            End Select
            Return sQty
        End Get
        Set(value As String)
            ' Decimal.TryParse sets the field to zero when the text does not parse, so bad input
            ' clears the quantity instead of keeping the old value. The parse uses the current
            ' culture.
            Decimal.TryParse(value, _FullItemQt)
        End Set
    End Property
    ''' <summary>
    ''' Same formatting and parsing as DisplayFullQuantity, applied to the 2/3 quantity.
    ''' </summary>
    Public Overridable Property DisplayPartial2Quantity As String
        Get
            Dim sQty As String
            Select Case DecimalBasedIssuanceCd
                Case "HUND", "QRTR"
                    sQty = _Partial2ItemQt.ToString("##0.00")
                Case "TENS", "HALF"
                    sQty = _Partial2ItemQt.ToString("##0.0")
                Case Else
                    sQty = _Partial2ItemQt.ToString("##0")
            End Select
            Return sQty
        End Get
        Set(value As String)
            Decimal.TryParse(value, _Partial2ItemQt)
        End Set
    End Property
    ''' <summary>
    ''' Same formatting and parsing as DisplayFullQuantity, applied to the 1/3 quantity.
    ''' </summary>
    Public Overridable Property DisplayPartial1Quantity As String
        Get
            Dim sQty As String
            Select Case DecimalBasedIssuanceCd
                Case "HUND", "QRTR"
                    sQty = _Partial1ItemQt.ToString("##0.00")
                Case "TENS", "HALF"
                    sQty = _Partial1ItemQt.ToString("##0.0")
                Case Else
                    sQty = _Partial1ItemQt.ToString("##0")
            End Select
            Return sQty
        End Get
        Set(value As String)
            Decimal.TryParse(value, _Partial1ItemQt)
        End Set
    End Property

    Private _allowProration As String
    ''' <summary>
    ''' Validate compares this case-insensitively with "yes" to choose between checking all three
    ''' quantities and checking only the full quantity.
    ''' </summary>
    Public Property AllowProration As String
        Get
            Return _allowProration
        End Get
        Set(value As String)
            _allowProration = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its default value; CloneMe uses this before filling values through the
    ''' initializer.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The fields are set only when isNew is True; otherwise the object is the same as one made by
    ''' the parameterless constructor. PCon_ID starts empty, so Validate reports the food item as
    ''' missing until one is assigned.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal ModelRxID As Guid, ByVal months As String)
        If isNew = True Then
            _ID = Guid.NewGuid
            _MRx_ID = ModelRxID
            _PCon_ID = Guid.Empty 'Special request "All" instead of specific foodID?
            _OddEvenCd = months
            _InsertDt = Date.Now
            _InsertStfpID = Guid.NewGuid
            _ModifyDt = Date.Now
            _ModifyStfpID = Guid.NewGuid
            ' Run after the assignments, so the base class's OriginalValues collection is empty
            ' once the new record has been set up.
            Me.OriginalValues.Clear()
        End If
    End Sub

    ''' <summary>
    ''' The copy gets a new ID, the given model ID and staff ID, and current UTC times for insert
    ''' and modify. The other values are copied from this instance's fields, including the three
    ''' quantities exactly as stored, so SetupProration is not run again.
    ''' </summary>
    Public Overridable Function CloneMe(ByVal modelRxID As Guid, ByVal stfpID As Guid) As cModProdContainer
        Return New cModProdContainer() With {.ID = Guid.NewGuid(), _
                                             .MRx_ID = modelRxID, _
                                             .PCon_ID = _PCon_ID, _
                                             .FC_ID = _FC_ID, _
                                             .CategoryNr = _CategoryNr, _
                                             .OddEvenCd = _OddEvenCd, _
                                             .InsertStfpID = stfpID, _
                                             .InsertDt = Date.UtcNow, _
                                             .ModifyStfpID = stfpID, _
                                             .ModifyDt = Date.UtcNow, _
                                             .StartFINr = _StartFINr, _
                                             .FullItemQt = _FullItemQt, _
                                             .Partial2ItemQt = _Partial2ItemQt, _
                                             .Partial1ItemQt = _Partial1ItemQt, _
                                             .DecimalBasedIssuanceCd = _DecimalBasedIssuanceCd, _
                                             .AllowProration = _allowProration, _
                                             .CashValueVoucher = _CashValueVoucher, _
                                             .CombineAverageIn = _CombineAverageIn, _
                                             .MinimumIssuanceNr = _MinimumIssuanceNr, _
                                             .MultiplierIssuanceNr = _MultiplierIssuanceNr, _
                                             .Name = _Name, _
                                             .OPCon_ID = _OPCon_ID, _
                                             .Prorate1Pct = _Prorate1Pct, _
                                             .Prorate2Pct = _Prorate2Pct, _
                                             .ProrateToZeroIn = _ProrateToZeroIn, _
                                             .StateFoodDeliveryType = _stateFoodDeliveryType}
    End Function

    ''' <summary>
    ''' Because the class carries HasSelfValidation, Enterprise Library validation calls this
    ''' method. It appends to results and never stops early, so one object can add several entries,
    ''' including several for the same field.
    ''' </summary>
    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)

        ' Error 9001 is reported here and for a missing food item. The field list holds the
        ' message's fill-in values, and the last argument names the field the result belongs to.
        If _FC_ID = Guid.Empty Then
            Dim fieldList As New List(Of String)
            fieldList.Add("Category")
            results.AddResult(New WICValidationResult(fieldList, "9001", Me, "Category"))
        End If

        If _PCon_ID = Guid.Empty Then
            Dim fieldList As New List(Of String)
            If Not _stateFoodDeliveryType = "EBT" Then
                fieldList.Add("Food Item")
            Else
                fieldList.Add("Subcategory")
            End If
            results.AddResult(New WICValidationResult(fieldList, "9001", Me, "Food Item"))
        End If

        ' Start FI rules apply only to non-EBT lines with a positive maximum. A missing value
        ' gives 9001, zero gives 9007, and a value above MaxStartFI gives 31039 with the item
        ' name. With MaxStartFI 3, a StartFINr of 4 fails and 3 passes.
        If Not _stateFoodDeliveryType = "EBT" Then
            If _MaxStartFI > 0 Then
                If _StartFINr.HasValue Then
                    If _StartFINr.Value = 0 Then
                        Dim fieldList As New List(Of String)
                        fieldList.Add("Start FI")
                        fieldList.Add("0")
                        results.AddResult(New WICValidationResult(fieldList, "9007", Me, "Start FI"))
                    ElseIf _StartFINr.Value > _MaxStartFI Then
                        Dim fieldList As New List(Of String)
                        fieldList.Add(_Name)
                        results.AddResult(New WICValidationResult(fieldList, "31039", Me, "Start FI"))
                    End If
                Else
                    Dim fieldList As New List(Of String)
                    fieldList.Add("Start FI    ")
                    results.AddResult(New WICValidationResult(fieldList, "9001", Me, "Start FI"))
                End If
            End If
        End If
        ' Prorated lines need at least one positive quantity out of the three. After that, each
        ' positive quantity is checked on its own against the minimum, the multiplier and the
        ' step.
        If AllowProration.ToLower = "yes" Then
            If _FullItemQt <= 0 And _Partial2ItemQt <= 0 And _Partial1ItemQt <= 0 Then
                Dim fieldList As New List(Of String)
                fieldList.Add("Qty or 2/3 Qty or 1/3 Qty")
                fieldList.Add("0")
                results.AddResult(New WICValidationResult(fieldList, "9007", Me, "Quantity"))
            Else
                ' For example, with MinimumIssuanceNr 2 and a full quantity of 1, error 31035 is
                ' reported. A full quantity of 0 skips this check.
                If _FullItemQt > 0 And _MinimumIssuanceNr > _FullItemQt Then
                    Dim fieldList As New List(Of String)
                    fieldList.Add("full")
                    fieldList.Add(Name)
                    fieldList.Add(_MinimumIssuanceNr.ToString)
                    results.AddResult(New WICValidationResult(fieldList, "31035", Me, "Quantity"))
                End If
                If _Partial2ItemQt > 0 And _MinimumIssuanceNr > _Partial2ItemQt Then
                    Dim fieldList As New List(Of String)
                    fieldList.Add("2/3")
                    fieldList.Add(Name)
                    fieldList.Add(_MinimumIssuanceNr.ToString)
                    results.AddResult(New WICValidationResult(fieldList, "31035", Me, "Quantity"))
                End If
                If _Partial1ItemQt > 0 And _MinimumIssuanceNr > _Partial1ItemQt Then
                    Dim fieldList As New List(Of String)
                    fieldList.Add("1/3")
                    fieldList.Add(Name)
                    fieldList.Add(_MinimumIssuanceNr.ToString)
                    results.AddResult(New WICValidationResult(fieldList, "31035", Me, "Quantity"))
                End If

                ' Each positive quantity must divide evenly by the multiplier. With a multiplier
                ' of 2, a full quantity of 5 gives 5 Mod 2 = 1 and fails with 31037, while 4
                ' passes.
                If _MultiplierIssuanceNr.HasValue Then

                    If _MultiplierIssuanceNr.Value > 1 Then
                        If _FullItemQt > 0 AndAlso _FullItemQt Mod _MultiplierIssuanceNr.Value <> 0 Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("full")
                            fieldList.Add(Name)
                            fieldList.Add(_MultiplierIssuanceNr.Value.ToString())
                            results.AddResult(New WICValidationResult(fieldList, "31037", Me, "Quantity"))
                        End If
                        If _Partial2ItemQt > 0 AndAlso _Partial2ItemQt Mod _MultiplierIssuanceNr.Value <> 0 Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("2/3")
                            fieldList.Add(Name)
                            fieldList.Add(_MultiplierIssuanceNr.Value.ToString())
                            results.AddResult(New WICValidationResult(fieldList, "31037", Me, "Quantity"))
                        End If
                        If _Partial1ItemQt > 0 AndAlso _Partial1ItemQt Mod _MultiplierIssuanceNr.Value <> 0 Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("1/3")
                            fieldList.Add(Name)
                            fieldList.Add(_MultiplierIssuanceNr.Value.ToString())
                            results.AddResult(New WICValidationResult(fieldList, "31037", Me, "Quantity"))
                        End If
                    End If

                End If

                ' Only QRTR and HALF get a step check here. TENS, HUND and WHOL quantities are not
                ' checked against their step.
                Select Case DecimalBasedIssuanceCd
                    Case "QRTR"
                        Dim decimalQtyTest As Decimal

                        ' The quantity times 4, rounded to two places, must equal its whole-number
                        ' rounding. 1.25 gives 5.00 and 5, so it passes; 1.3 gives 5.20 and 5, so
                        ' it fails with 31043. Because of the rounding to two places, 1.251 also
                        ' passes.
                        decimalQtyTest = Math.Round(_FullItemQt * 4, 2)
                        If decimalQtyTest <> Math.Round(_FullItemQt * 4, 0) Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("Qty")
                            fieldList.Add(_FullItemQt.ToString("##0.00"))
                            fieldList.Add("Quarter")
                            results.AddResult(New WICValidationResult(fieldList, "31043", Me, "Qty"))
                        End If

                        decimalQtyTest = Math.Round(_Partial2ItemQt * 4, 2)
                        If decimalQtyTest <> Math.Round(_Partial2ItemQt * 4, 0) Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("2/3 Qty")
                            fieldList.Add(_Partial2ItemQt.ToString("##0.00"))
                            fieldList.Add("Quarter")
                            results.AddResult(New WICValidationResult(fieldList, "31043", Me, "2/3 Qty"))
                        End If

                        decimalQtyTest = Math.Round(_Partial1ItemQt * 4, 2)
                        If decimalQtyTest <> Math.Round(_Partial1ItemQt * 4, 0) Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("1/3 Qty")
                            fieldList.Add(_Partial1ItemQt.ToString("##0.00"))
                            fieldList.Add("Quarter")
                            results.AddResult(New WICValidationResult(fieldList, "31043", Me, "1/3 Qty"))
                        End If

                    Case "HALF"
                        Dim decimalQtyTest As Decimal

                        ' Same test with a factor of 2 and one decimal place: 2.5 gives 5.0 and
                        ' passes, while 2.3 gives 4.6 against 5 and fails.
                        decimalQtyTest = Math.Round(_FullItemQt * 2, 1)
                        If decimalQtyTest <> Math.Round(_FullItemQt * 2, 0) Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("Qty")
                            fieldList.Add(_FullItemQt.ToString("##0.0"))
                            fieldList.Add("Half")
                            results.AddResult(New WICValidationResult(fieldList, "31043", Me, "Qty"))
                        End If

                        decimalQtyTest = Math.Round(_Partial2ItemQt * 2, 1)
                        If decimalQtyTest <> Math.Round(_Partial2ItemQt * 2, 0) Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("2/3 Qty")
                            fieldList.Add(_Partial2ItemQt.ToString("##0.0"))
                            fieldList.Add("Half")
                            results.AddResult(New WICValidationResult(fieldList, "31043", Me, "2/3 Qty"))
                        End If

                        decimalQtyTest = Math.Round(_Partial1ItemQt * 2, 1)
                        If decimalQtyTest <> Math.Round(_Partial1ItemQt * 2, 0) Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("1/3 Qty")
                            fieldList.Add(_Partial1ItemQt.ToString("##0.0"))
                            fieldList.Add("Half")
                            results.AddResult(New WICValidationResult(fieldList, "31043", Me, "1/3 Qty"))
                        End If

                End Select

            End If
        Else
            ' Without proration only the full quantity is checked, and it must be positive. The
            ' partial quantities are ignored here whatever they hold.
            If _FullItemQt <= 0 Then
                Dim fieldList As New List(Of String)
                fieldList.Add("Qty")
                fieldList.Add("0")
                results.AddResult(New WICValidationResult(fieldList, "9007", Me, "Quantity"))
            Else
                If _FullItemQt > 0 And _MinimumIssuanceNr > _FullItemQt Then
                    Dim fieldList As New List(Of String)
                    fieldList.Add("full")
                    fieldList.Add(Name)
                    fieldList.Add(_MinimumIssuanceNr.ToString)
                    results.AddResult(New WICValidationResult(fieldList, "31035", Me, "Quantity"))
                End If

                ' Same multiplier test as the prorated branch, applied only to the full quantity.
                If _MultiplierIssuanceNr.HasValue Then
                    If _MultiplierIssuanceNr.Value > 1 Then
                        If _FullItemQt > 0 AndAlso _FullItemQt Mod _MultiplierIssuanceNr.Value <> 0 Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("full")
                            fieldList.Add(Name)
                            fieldList.Add(_MultiplierIssuanceNr.Value.ToString())
                            results.AddResult(New WICValidationResult(fieldList, "31037", Me, "Quantity"))
                        End If
                    End If
                End If

                ' Same quarter and half step tests as above, applied only to the full quantity.
                Select Case DecimalBasedIssuanceCd
                    Case "QRTR"
                        Dim decimalQtyTest As Decimal

                        decimalQtyTest = Math.Round(_FullItemQt * 4, 2)
                        If decimalQtyTest <> Math.Round(_FullItemQt * 4, 0) Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("Qty")
                            fieldList.Add(_FullItemQt.ToString("##0.00"))
                            fieldList.Add("Quarter")
                            results.AddResult(New WICValidationResult(fieldList, "31043", Me, "Qty"))
                        End If

                    Case "HALF"
                        Dim decimalQtyTest As Decimal

                        decimalQtyTest = Math.Round(_FullItemQt * 2, 1)
                        If decimalQtyTest <> Math.Round(_FullItemQt * 2, 0) Then
                            Dim fieldList As New List(Of String)
                            fieldList.Add("Qty")
                            fieldList.Add(_FullItemQt.ToString("##0.0"))
                            fieldList.Add("Half")
                            results.AddResult(New WICValidationResult(fieldList, "31043", Me, "Qty"))
                        End If

                End Select
            End If
        End If

        ' A cash-value voucher line with proration on must carry the same amount in every
        ' quantity. A full quantity of 10 with a 2/3 quantity of 7 reports 9507 for the 2/3
        ' quantity.
        If _CashValueVoucher Then
            If AllowProration.ToLower = "yes" Then
                If Not _FullItemQt = _Partial2ItemQt Then
                    Dim fieldList As New List(Of String)
                    fieldList.Add("For CVV, 2/3 Qty")
                    fieldList.Add("Qty")
                    results.AddResult(New WICValidationResult(fieldList, "9507", Me, "2/3 Qty"))
                End If
                If Not _FullItemQt = _Partial1ItemQt Then
                    Dim fieldList As New List(Of String)
                    fieldList.Add("For CVV, 1/3 Qty")
                    fieldList.Add("Qty")
                    results.AddResult(New WICValidationResult(fieldList, "9507", Me, "1/3 Qty"))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The full quantity is always replaced with decVal, but the partial quantities are recomputed
    ''' only when decVal is positive. With zero, a negative value, or a step code not listed below,
    ''' the partial quantities keep their earlier values.
    ''' </summary>
    Public Sub SetupProration(ByVal decVal As Decimal)
        Dim partial2 As Decimal
        Dim partial1 As Decimal

        _FullItemQt = decVal

        If _FullItemQt > 0 Then
            ' The percentages are plain multipliers. A full quantity of 3 with Prorate2Pct 0.67
            ' and Prorate1Pct 0.33 gives 2.01 and 0.99 before rounding.
            partial2 = _FullItemQt * _Prorate2Pct
            partial1 = _FullItemQt * _Prorate1Pct

            Select Case _DecimalBasedIssuanceCd
                Case "WHOL"
                    ' Rounds to whole units with halves going up. With a full quantity of 5 and
                    ' percentages 0.67 and 0.33, 3.35 becomes 3 and 1.65 becomes 2.
                    _Partial2ItemQt = Math.Round(partial2, 0, MidpointRounding.AwayFromZero)
                    _Partial1ItemQt = Math.Round(partial1, 0, MidpointRounding.AwayFromZero)
                    ' With a full quantity of 1 and 0.33, the 1/3 quantity rounds to 0 and is
                    ' raised to 1 unless ProrateToZeroIn is True. The other step codes apply their
                    ' own smallest step in the same way.
                    If _Partial2ItemQt <= 0 And Not _ProrateToZeroIn Then
                        _Partial2ItemQt = 1
                    End If
                    If _Partial1ItemQt <= 0 And Not _ProrateToZeroIn Then
                        _Partial1ItemQt = 1
                    End If
                Case "HALF"
                    ' Doubling, rounding to a whole number and halving snaps the value to the
                    ' nearest 0.5. For example, 2.01 becomes 4.02, then 4, then 2.0, and 0.99
                    ' becomes 1.0.
                    _Partial2ItemQt = Math.Round(partial2 * 2, 0, MidpointRounding.AwayFromZero) / 2
                    _Partial1ItemQt = Math.Round(partial1 * 2, 0, MidpointRounding.AwayFromZero) / 2
                    If _Partial2ItemQt <= 0 And Not _ProrateToZeroIn Then
                        _Partial2ItemQt = 0.5D
                    End If
                    If _Partial1ItemQt <= 0 And Not _ProrateToZeroIn Then
                        _Partial1ItemQt = 0.5D
                    End If
                Case "QRTR"
                    ' The same technique with a factor of 4 snaps the value to quarters. For
                    ' example, 0.99 becomes 3.96, then 4, then 1.0, and 0.6 becomes 2.4, then 2,
                    ' then 0.5.
                    _Partial2ItemQt = Math.Round(partial2 * 4, 0, MidpointRounding.AwayFromZero) / 4
                    _Partial1ItemQt = Math.Round(partial1 * 4, 0, MidpointRounding.AwayFromZero) / 4
                    If _Partial2ItemQt <= 0 And Not _ProrateToZeroIn Then
                        _Partial2ItemQt = 0.25D
                    End If
                    If _Partial1ItemQt <= 0 And Not _ProrateToZeroIn Then
                        _Partial1ItemQt = 0.25D
                    End If
                Case "TENS"
                    ' Rounds to one decimal place, with midpoints going away from zero. For
                    ' example, 1.65 becomes 1.7, and a 0.04 that rounds to 0 is raised to 0.1
                    ' unless ProrateToZeroIn is True.
                    _Partial2ItemQt = Math.Round(partial2, 1, MidpointRounding.AwayFromZero)
                    _Partial1ItemQt = Math.Round(partial1, 1, MidpointRounding.AwayFromZero)
                    If _Partial2ItemQt <= 0 And Not _ProrateToZeroIn Then
                        _Partial2ItemQt = 0.1D
                    End If
                    If _Partial1ItemQt <= 0 And Not _ProrateToZeroIn Then
                        _Partial1ItemQt = 0.1D
                    End If
                Case "HUND"
                    ' Rounds to two decimal places in the same way. For example, 0.335 becomes
                    ' 0.34, and a result of 0 is raised to 0.01 unless ProrateToZeroIn is True.
                    _Partial2ItemQt = Math.Round(partial2, 2, MidpointRounding.AwayFromZero)
                    _Partial1ItemQt = Math.Round(partial1, 2, MidpointRounding.AwayFromZero)
                    If _Partial2ItemQt <= 0 And Not _ProrateToZeroIn Then
                        _Partial2ItemQt = 0.01D
                    End If
                    If _Partial1ItemQt <= 0 And Not _ProrateToZeroIn Then
                        _Partial1ItemQt = 0.01D
                    End If
            End Select
        End If
    End Sub

End Class
End Namespace
