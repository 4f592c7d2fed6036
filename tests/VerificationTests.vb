Imports System.Globalization
Imports TALMEBEX.FoodManagement.ModelFoodPackages.[Interface].BusinessEntities

''' <summary>
''' Verification of a small dataset: a child and a woman profile, food rules for milk and cereal,
''' three containers and two packages for the child, one within the rules and one over the milk
''' limit. Paper FIs, one full FI, no proration, formula kept apart.
''' </summary>
Public Class VerificationTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from this dataset and may
    ''' change it freely.
    ''' </summary>
    Private ReadOnly ds As New cModelDatsetEntity
    Private ReadOnly child As New cParticipantProfile With {.ID = Guid.NewGuid(), .PartTypeCodeDescription = "Child", .ParticipantTypeCd = "C", .BFLevelCd = "NONE", .MinAgeMoNr = 12, .MaxAgeMoNr = 60, .Status = "A"}
    Private ReadOnly woman As New cParticipantProfile With {.ID = Guid.NewGuid(), .PartTypeCodeDescription = "Woman", .ParticipantTypeCd = "W", .Status = "A"}
    Private ReadOnly rules As New cFoodRulesDatasetEntity
    Private ReadOnly wholeMilk, milk, cereal As cProdContainerModel
    Private ReadOnly passing, breaking As cModelRx

    Public Sub New()
        ' The invariant culture fixes how numbers such as 64.00 are written in the error
        ' parameters.
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
        rules.cParticipantProfileList.Add(child)
        rules.cParticipantProfileList.Add(woman)
        ' Packages are checked against food rules reached through this link.
        ds.FoodRulesDataset = rules
        Dim milkProd = Guid.NewGuid(), cerealProd = Guid.NewGuid()
        ' The child may have 64 oz of milk and 36 oz of cereal, and the woman 128 oz of milk.
        Rule("Milk", 64, milkProd, child)
        Rule("Milk", 128, milkProd, woman)
        Rule("Cereal", 36, cerealProd, child)
        ' This 10 oz milk rule ended yesterday. Passing's 2 × 32 = 64 oz passes only if this rule
        ' is left out.
        Rule("Milk", 10, milkProd, child).EndDtDate = Date.Today.AddDays(-1)
        ' milk is preferred over wholeMilk, its original; cereal has none, as the translator leaves it.
        wholeMilk = Container("MILK WHOLE 1QT", milkProd, 32, Nothing)
        milk = Container("MILK 1% 1QT", milkProd, 32, wholeMilk.ID)
        cereal = Container("CEREAL 12OZ", cerealProd, 12, Nothing)
        passing = Package("Child", child, (milk, 2D), (cereal, 3D))
        breaking = Package("Child more milk", child, (milk, 3D))
        breaking.cModRXPartProfileList.Add(New cModRxPartProfile(True, breaking.ID, woman.ID))
    End Sub

    Private Function Rule(ByVal name As String, ByVal max As Decimal, ByVal prod As Guid, ByVal profile As cParticipantProfile) As cFoodRule
        ' The same limit applies to full, 2/3 and 1/3, so the tier does not change the outcome.
        ' The rule runs from one year back to one year ahead.
        Dim r As New cFoodRule With {.ID = Guid.NewGuid(), .Name = name, .MaxConstraintNr = max, .Partial2ConstraintNr = max,
            .Partial1ConstraintNr = max, .EffectiveDtDate = Date.Today.AddYears(-1), .EndDtDate = Date.Today.AddYears(1)}
        r.cFoodRulePartProfileList.Add(New cFoodRulePartProfile With {.ID = Guid.NewGuid(), .FDR_ID = r.ID, .PPro_ID = profile.ID})
        ' With NutritionalEqNr 1, the total below is simply containers × ounces, for example 3 ×
        ' 32 = 96.
        r.cFoodRuleProdList.Add(New cFoodRuleProd With {.ID = Guid.NewGuid(), .FDR_ID = r.ID, .Prod_ID = prod, .NutritionalEqNr = 1})
        rules.cFoodRuleList.Add(r)
        Return r
    End Function

    Private Function Container(ByVal fidc As String, ByVal prod As Guid, ByVal ounces As Decimal, ByVal original As Guid?) As cProdContainerModel
        ' The container is active from one year ago to one year ahead. OPCon_ID points to its
        ' original, if it has one.
        Dim c As New cProdContainerModel With {.ID = Guid.NewGuid(), .FIDc = fidc, .Name = fidc, .Prod_ID = prod,
            .UnitsPerContainerNr = ounces, .UOMCd = "OZ", .MinimumIssuanceNr = 1, .OPCon_ID = original,
            .EffectiveDt = DateTimeOffset.Now.AddYears(-1), .EffectiveDtDate = Date.Today.AddYears(-1), .EndDt = DateTimeOffset.Now.AddYears(1)}
        ds.cProdContainerModelList.Add(c)
        Return c
    End Function

    Private Function Package(ByVal name As String, ByVal profile As cParticipantProfile, ByVal ParamArray lines As (c As cProdContainerModel, qty As Decimal)()) As cModelRx
        ' One full FI and no proration, as in the class summary.
        Dim p As New cModelRx(True, DateTimeOffset.Now.AddYears(1)) With {.Name = name, .FullChecksNr = 1, .AllowProration = "NO"}
        p.cModRXPartProfileList.Add(New cModRxPartProfile(True, p.ID, profile.ID))
        For Each l In lines
            p.cModProdContainerList.Add(New cModProdContainer(True, p.ID, "ALL") With {.PCon_ID = l.c.ID, .FullItemQt = l.qty, .StartFINr = 1})
        Next
        ds.cModelRxList.Add(p)
        Return p
    End Function

    Private Function VerifyOne(ByVal p As cModelRx) As Boolean
        ' Every test verifies with these same arguments, and VerifyAllModelFoodPackages receives
        ' them too.
        Return ds.VerifyOneModelFoodPackage(p, "FI", 5, 3, "no", 0, 0)
    End Function

    <Fact>
    Public Sub PackageWithinTheRulesPassesEvenWithAContainerLackingAnOriginal()
        ' Cereal 3 × 12 = 36 oz meets its 36 limit, and milk 2 × 32 = 64 oz meets its 64 limit.
        Assert.True(VerifyOne(passing))
        Assert.Empty(ds.ValidationResults)
    End Sub

    <Fact>
    Public Sub PackageOverAFoodRuleGetsAProfileError()
        Assert.False(VerifyOne(breaking))
        Dim result = ds.ValidationResults.Single()
        Assert.Equal(breaking.ID, result.Id)
        ' A broken limit is a profile error, not a model error.
        Assert.Empty(result.ModelErrors)
        ' Only the child's limit is passed; the woman may have 128 oz.
        Dim pe = result.ProfileErrors.Single()
        ' The error is grouped under the child's ProfileConcatenation.
        Assert.Equal(child.ProfileConcatenation, pe.Description)
        Dim item = pe.ProfileErrorItems.Single()
        Assert.Equal(31033, item.ErrorNumber)
        ' The parameters are the rule name, the container name, the limit and the total that was
        ' reached.
        Assert.Equal({"Milk", "MILK 1% 1QT", "64.00 oz", "96.00 oz"}, item.Parameters)
        ' A line whose container is gone is passed over; the lines after it are still counted.
        breaking.cModProdContainerList.Insert(0, New cModProdContainer(True, breaking.ID, "ALL") With {.PCon_ID = Guid.NewGuid(), .FullItemQt = 1, .StartFINr = 1})
        Assert.False(VerifyOne(breaking))
        ' The line after it still adds up to 96 oz and gives 31033.
        Assert.Equal(31033, ds.ValidationResults.Single().ProfileErrors.Single().ProfileErrorItems.Single().ErrorNumber)
    End Sub

    <Fact>
    Public Sub VerifyAllReportsOnlyTheBrokenActivePackage()
        ' 9 × 32 oz is far above the limit, but the package ended yesterday.
        Dim ended = Package("Ended", child, (milk, 9D))
        ended.EndDt = DateTimeOffset.Now.AddDays(-1)
        Assert.False(ds.VerifyAllModelFoodPackages("FI", 5, 3, "no", 0, 0))
        ' Only breaking is reported; the ended package is not checked against the food rules.
        Assert.Equal(breaking.ID, ds.ValidationResults.Single().Id)
        ' Verifying one package starts afresh; an ended one must have no profiles left.
        Assert.True(VerifyOne(passing))
        Assert.False(VerifyOne(ended))
        ' The ended package still holds its child profile, which gives 31013 first.
        Assert.Equal(31013, ds.ValidationResults.Single().ModelErrors.First().ErrorNumber)
    End Sub

    <Fact>
    Public Sub EndedOriginalContainerIsReportedUnderItsOwnID()
        wholeMilk.EndDt = DateTimeOffset.Now.AddDays(-1)
        ' wholeMilk is milk's original, and passing uses milk, so ending wholeMilk fails passing.
        Assert.False(VerifyOne(passing))
        Dim e = ds.ValidationResults.Single().ModelErrors.Single()
        Assert.Equal(31006, e.ErrorNumber)
        ' The error item carries the original's ID, but milk's FIDc as its description.
        Assert.Equal(wholeMilk.ID, e.ModelErrorItems.Single().Id)
        Assert.Equal(milk.FIDc, e.ModelErrorItems.Single().Description)
    End Sub

End Class
