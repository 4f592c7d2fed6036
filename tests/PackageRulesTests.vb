Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.FoodManagement.ModelFoodPackages.[Interface].BusinessEntities
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

''' <summary>
''' The package and food row rules, run through Validation.Validate with the properties that
''' ModelFoodPackageViewPresenter.ValidatePkg and ValidateFoods set just before it.
''' </summary>
Public Class PackageRulesTests

    ''' <summary>The message numbers of the results, in order, separated by spaces.</summary>
    Friend Shared Function Codes(Of T)(ByVal target As T) As String
        ' Validation.Validate(Of T) runs the rules for the static type T, and each result's
        ' Message holds a number. An empty string therefore means the target passed, and a
        ' repeated number means several members broke the same rule.
        Return String.Join(" ", Validation.Validate(Of T)(target).Select(Function(r) r.Message))
    End Function

    Private Shared Function Params(Of T)(ByVal target As T) As String
        ' Each result is cast to WICValidationResult to reach its Parameters. Parameters are
        ' joined by commas within a result and by bars between results, in the same order that
        ' Codes lists them. Cast throws if a rule returns any other result type.
        Return String.Join("|", Validation.Validate(Of T)(target).Cast(Of WICValidationResult).Select(Function(r) String.Join(",", r.Parameters)))
    End Function

    ' A row as ValidateFoods leaves it after PopulateContainerFields: full 3, 2/3 2, 1/3 1.
    Private Shared Function Row(Optional ByVal proration As String = "YES") As cModProdContainer
        ' StartFINr 1 lies within MaxStartFI 2. The quantities 3, 2 and 1 are whole numbers and
        ' multiples of MinimumIssuanceNr 1, so this row gives no result and each test breaks one
        ' field at a time.
        Return New cModProdContainer(True, Guid.NewGuid(), "ALL") With {.PCon_ID = Guid.NewGuid(), .FC_ID = Guid.NewGuid(),
            .Name = "Milk", .MinimumIssuanceNr = 1, .DecimalBasedIssuanceCd = "WHOL", .FullItemQt = 3, .Partial2ItemQt = 2,
            .Partial1ItemQt = 1, .StartFINr = 1, .MaxStartFI = 2, .StateFoodDeliveryType = "FI", .AllowProration = proration}
    End Function

    <Fact>
    Public Sub FoodRowNeedsCategoryAndItem()
        Assert.Equal("", Codes(Row()))
        Dim r = Row()
        r.FC_ID = Guid.Empty
        ' With both IDs empty, each missing field gives its own 9001.
        r.PCon_ID = Guid.Empty
        Assert.Equal("9001 9001", Codes(r))
        ' For FI delivery, the second missing field is called Food Item.
        Assert.Equal("Category|Food Item", Params(r))
        r.StateFoodDeliveryType = "EBT"
        ' Under EBT, the same missing field is called Subcategory: only the label follows
        ' StateFoodDeliveryType.
        Assert.Equal("Category|Subcategory", Params(r))
    End Sub

    <Fact>
    Public Sub StartFIMustBeSetAndWithinMaxStartFI()
        Dim r = Row()
        r.StartFINr = 0
        ' A start of zero gives 9007, not the 9001 that an unset start gives below.
        Assert.Equal("9007", Codes(r))
        r.StartFINr = 3
        Assert.Equal("31039", Codes(r))
        ' A start of 3 passes MaxStartFI 2, and the row's Name is the only parameter.
        Assert.Equal("Milk", Params(r))
        r.StartFINr = Nothing
        Assert.Equal("9001", Codes(r))
        ' Not checked for EBT, nor while MaxStartFI is 0.
        r.StateFoodDeliveryType = "EBT"
        Assert.Equal("", Codes(r))
        r.StateFoodDeliveryType = "FI"
        ' StartFINr is still Nothing here, so a MaxStartFI of 0 turns off even the missing-start
        ' check.
        r.MaxStartFI = 0
        Assert.Equal("", Codes(r))
    End Sub

    <Fact>
    Public Sub ProratedQuantitiesFollowMinimumMultipleAndGrid()
        Dim r = Row("yes")
        r.FullItemQt = 0 : r.Partial2ItemQt = 0 : r.Partial1ItemQt = 0
        ' All three tiers at zero give a single 9007, not one per tier.
        Assert.Equal("9007", Codes(r))
        ' A tier of zero is not held to the minimum.
        r = Row() : r.MinimumIssuanceNr = 2 : r.FullItemQt = 1 : r.Partial2ItemQt = 1 : r.Partial1ItemQt = 0
        Assert.Equal("31035 31035", Codes(r))
        ' Each result carries the tier, the row name and the minimum.
        Assert.Equal("full,Milk,2|2/3,Milk,2", Params(r))
        r = Row() : r.MinimumIssuanceNr = 0 : r.Partial1ItemQt = 0.5D : r.MultiplierIssuanceNr = 1
        Assert.Equal("", Codes(r))
        ' With multiplier 2, full 3 and 1/3 0.5 are not multiples and fail, while 2/3 2 is a
        ' multiple and passes.
        r.MultiplierIssuanceNr = 2
        Assert.Equal("31037 31037", Codes(r))
        Assert.Equal("full,Milk,2|1/3,Milk,2", Params(r))
        ' On the QRTR grid, full 1.25 fits and 1/3 1.3 does not.
        r = Row() : r.DecimalBasedIssuanceCd = "QRTR" : r.FullItemQt = 1.25D : r.Partial1ItemQt = 1.3D
        Assert.Equal("31043", Codes(r))
        ' The value is shown as 1.30, and the grid appears as Quarter.
        Assert.Equal("1/3 Qty,1.30,Quarter", Params(r))
        r = Row() : r.DecimalBasedIssuanceCd = "HALF" : r.FullItemQt = 1.5D : r.Partial2ItemQt = 1.3D
        Assert.Equal("31043", Codes(r))
        ' On the HALF grid, 2/3 1.3 fails and its value is shown as 1.3, not 1.30 as on the QRTR
        ' grid.
        Assert.Equal("2/3 Qty,1.3,Half", Params(r))
    End Sub

    <Fact>
    Public Sub UnproratedRowChecksTheFullQuantityOnly()
        Dim r = Row("NO")
        r.FullItemQt = 0
        Assert.Equal("9007", Codes(r))
        ' Unprorated, the zero full quantity is reported under the label Qty with the value 0.
        Assert.Equal("Qty,0", Params(r))
        r = Row("NO") : r.MinimumIssuanceNr = 2 : r.Partial2ItemQt = 0 : r.Partial1ItemQt = 1
        ' Minimum 2 would fail the 2/3 tier of 0 and the 1/3 tier of 1, but only the full 3 is
        ' checked here.
        Assert.Equal("", Codes(r))
        r.MinimumIssuanceNr = 4
        ' Minimum 4 is above full 3, so exactly one 31035 appears.
        Assert.Equal("31035", Codes(r))
        r = Row("NO") : r.MultiplierIssuanceNr = 2
        ' Full 3 is not a multiple of 2, which gives one 31037. The 1/3 tier of 1 is not looked
        ' at.
        Assert.Equal("31037", Codes(r))
        r = Row("NO") : r.DecimalBasedIssuanceCd = "QRTR" : r.FullItemQt = 1.3D : r.Partial1ItemQt = 0.1D
        ' Only the full 1.3 is off the quarter grid and reported; the 1/3 tier of 0.1 is ignored.
        Assert.Equal("31043", Codes(r))
        r = Row("NO") : r.DecimalBasedIssuanceCd = "HALF" : r.FullItemQt = 1.25D
        ' 1.25 is not on a half grid.
        Assert.Equal("31043", Codes(r))
    End Sub

    <Fact>
    Public Sub CashValueVoucherPartialsMustEqualTheFullQuantity()
        Dim r = Row()
        r.CashValueVoucher = True
        ' With the flag set, the default 2/3 tier of 2 and 1/3 tier of 1 each differ from full 3,
        ' giving two 9507.
        Assert.Equal("9507 9507", Codes(r))
        r.Partial2ItemQt = 3
        Assert.Equal("9507", Codes(r))
        ' After 2/3 is raised to 3, only the 1/3 mismatch is left, and its first parameter names
        ' the tier.
        Assert.Equal("For CVV, 1/3 Qty,Qty", Params(r))
        r.AllowProration = "NO"
        ' Without proration, the partials are not compared with the full quantity.
        Assert.Equal("", Codes(r))
    End Sub

    ' A package as ValidatePkg leaves it: active until next year, full 3, 2/3 2, 1/3 1.
    Private Shared Function Pkg(ByVal ParamArray containers As cProdContainerModel()) As cModelRx
        Dim ds As New cModelDatsetEntity
        ' Counts of 3, 2 and 1 and an end date next year keep the package valid. Containers go
        ' into the dataset that the package reaches through ModelDatasetReference, so rules that
        ' read a container's kind find it there.
        Dim p As New cModelRx(True, DateTimeOffset.Now.AddYears(1)) With {.Name = "Child", .FullChecksNr = 3,
            .Partial2ChecksNr = 2, .Partial1ChecksNr = 1, .StateFoodDeliveryType = "FI", .FormulaMixedFIs = "no",
            .ModelDatasetReference = ds, .AllowProration = "YES"}
        For Each c In containers
            ds.cProdContainerModelList.Add(c)
            ' Each food line links to its container by PCon_ID and to the package by p.ID.
            p.cModProdContainerList.Add(New cModProdContainer(True, p.ID, "ALL") With {.PCon_ID = c.ID, .StartFINr = 1, .FullItemQt = 1})
        Next
        Return p
    End Function

    Private Shared Function Container(Optional ByVal formula As Boolean = False, Optional ByVal cvv As Boolean? = Nothing) As cProdContainerModel
        ' cvv stays Nothing unless it is passed, so CashValueVoucherIn is left unset rather than
        ' False.
        Return New cProdContainerModel With {.ID = Guid.NewGuid(), .FormulaIn = formula, .CashValueVoucherIn = cvv}
    End Function

    <Fact>
    Public Sub PackageNeedsNameAndEndAfterEffectiveDate()
        Dim p = Pkg(Container())
        Assert.Equal("", Codes(p))
        p.Name = "  "
        ' A name made only of spaces counts as missing.
        Assert.Equal("9001", Codes(p))
        ' The single result is keyed on Name.
        Assert.Equal("Name", Validation.Validate(p).Single().Key)
        p = Pkg(Container())
        p.EndDtDate = p.EffectiveDtDate
        ' An end date equal to the effective date gives 9021.
        Assert.Equal("9021", Codes(p))
        ' A fresh package ends when it starts and has no food.
        Dim fresh As New cModelRx(True) With {.Name = "New", .StateFoodDeliveryType = "FI", .FormulaMixedFIs = "no", .AllowProration = "NO"}
        ' Codes keeps the date result ahead of the empty-food result.
        Assert.Equal("9021 30011", Codes(fresh))
    End Sub

    <Fact>
    Public Sub SortOrderThatIsNoByteBecomesZero()
        Dim p = Pkg(Container())
        For Each entered In {"1.5", "300"}
            p.DisplaySortOrderNr = "7"
            ' Each pass first stores a valid 7, so the assertion shows the setter replacing 1.5
            ' (not whole) and 300 (over a byte's 255) with 0.
            p.DisplaySortOrderNr = entered
            Assert.Equal("0", p.DisplaySortOrderNr)
        Next
    End Sub

    <Fact>
    Public Sub EndedPackageMayNotKeepProfilesOrSwitching()
        Dim p = Pkg(Container())
        p.Name = ""
        p.EffectiveDtDate = Date.Today.AddDays(-9)
        p.EndDt = DateTimeOffset.Now.AddDays(-2)
        p.EndDtDate = p.EndDt.Date
        ' The package ended two days ago, and its blank name goes unreported.
        Assert.Equal("", Codes(p))
        p.cModRXPartProfileList.Add(New cModRxPartProfile(True, p.ID, Guid.NewGuid()) With {.DefaultModelIn = True})
        ' A single profile marked DefaultModelIn brings two results.
        Assert.Equal("31013 31014", Codes(p))
    End Sub

    <Fact>
    Public Sub FICountsRequiredByTheKindsOfFood()
        Dim p = Pkg(Container(), Container(True), Container(cvv:=True))
        p.Partial1ChecksNr = Nothing
        p.Partial2FormulaChecksNr = 1
        ' The containers are plain, formula and cash value voucher. The plain one lacks its 1/3
        ' count. The formula one lacks the full and 1/3 formula counts, because Pkg sets only the
        ' 2/3 formula count.
        Assert.Equal("9003 9003 9003", Codes(p))
        Assert.Equal("Non-Formula 1/3 Package FIs,a Non-Cash Value Voucher Non-Formula Food Item|" &
                     "Formula Full Package FIs,a Formula Food Item|Formula 1/3 Package FIs,a Formula Food Item", Params(p))
        ' Mixed FIs: formula shares the non-formula counts.
        p.FormulaMixedFIs = " Yes "
        ' " Yes " still counts as mixed despite padding and case, so only the plain 1/3 gap
        ' remains.
        Assert.Equal("9003", Codes(p))
        ' Cash value vouchers alone need no counts, nor does EBT.
        p = Pkg(Container(cvv:=True), Container(True, True))
        p.FullChecksNr = Nothing
        ' With no full count set, the package is still not flagged.
        Assert.Equal("", Codes(p))
        p = Pkg(Container(True))
        p.StateFoodDeliveryType = "EBT"
        Assert.Equal("", Codes(p))
    End Sub

    <Fact>
    Public Sub NoFoodMayStartBeyondTheSmallestFICount()
        Dim p = Pkg(Container(), Container())
        p.cModProdContainerList(1).StartFINr = 2
        ' The smallest count is the 1/3 count of 1, so a start at FI 2 gives 31040.
        Assert.Equal("31040", Codes(p))
        p.AllowProration = "NO"
        Assert.Equal("", Codes(p))
    End Sub

End Class
