Imports TALMEBEX.FoodManagement.ModelFoodPackages.[Interface].BusinessEntities
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

''' <summary>
''' CheckIfSaveNeeded and RemoveUnchanged on a dataset loaded as the translators load it: each
''' persisted property is set and recorded in OriginalValues under its name.
''' </summary>
Public Class ChangeTrackingTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so every test starts from this
    ''' freshly loaded dataset and its edits never reach another test.
    ''' </summary>
    Private ReadOnly ds As New cModelDatsetEntity
    Private ReadOnly model As cModelRx
    Private ReadOnly line As cModProdContainer

    ''' <summary>
    ''' Clears any earlier record, then stores each named property's current value, read late-bound
    ''' through CallByName, as its original value; a property left out of names has no original to
    ''' be compared with. It returns the same object so building and loading fit in one expression.
    ''' </summary>
    Private Shared Function Loaded(Of T As cWICBusinessObject)(ByVal obj As T, ByVal ParamArray names As String()) As T
        obj.OriginalValues.Clear()
        For Each name In names
            obj.OriginalValues.Add(name, CallByName(obj, name, CallType.Get))
        Next
        Return obj
    End Function

    Public Sub New()
        ' Properties named here but not set in the initializer, such as Partial2ChecksNr, are
        ' recorded with their default values, so leaving them untouched still counts as unchanged.
        model = Loaded(New cModelRx With {.ID = Guid.NewGuid(), .Name = "Child", .FullChecksNr = 1, .InsertDt = Date.UtcNow,
            .EffectiveDt = DateTimeOffset.Now, .EndDt = DateTimeOffset.Now.AddYears(1)},
            "ID", "Name", "FullChecksNr", "Partial2ChecksNr", "Partial1ChecksNr", "DisplaySeqNr", "InsertStfpID", "InsertDt",
            "ModifyStfpID", "ModifyDt", "FullFormulaChecksNr", "Partial2FormulaChecksNr", "Partial1FormulaChecksNr", "EffectiveDt", "EndDt")
        model.cModRXPartProfileList.Add(Loaded(New cModRxPartProfile With {.ID = Guid.NewGuid(), .MRx_ID = model.ID, .PPro_ID = Guid.NewGuid()},
            "ID", "MRx_ID", "PPro_ID", "DefaultModelIn", "InsertStfpID", "InsertDt"))
        ' FullItemQt is recorded as 2 here; the edit test changes it to 3 and back to 2.
        line = Loaded(New cModProdContainer With {.ID = Guid.NewGuid(), .MRx_ID = model.ID, .PCon_ID = Guid.NewGuid(), .OddEvenCd = "ALL",
            .StartFINr = 1, .FullItemQt = 2}, "ID", "MRx_ID", "PCon_ID", "OddEvenCd", "InsertStfpID", "InsertDt", "ModifyStfpID",
            "ModifyDt", "StartFINr", "FullItemQt", "Partial2ItemQt", "Partial1ItemQt")
        model.cModProdContainerList.Add(line)
        ds.cModelRxList.Add(model)
        ' Its ID is the line's PCon_ID, so the container the line points to is in the dataset's
        ' own list.
        ds.cProdContainerModelList.Add(Loaded(New cProdContainerModel With {.ID = line.PCon_ID, .FIDc = "MILK", .OPCon_ID = Nothing},
            "ID", "Prod_ID", "UnitsPerContainerNr", "FIDc", "PreparedSizeNr", "OPCon_ID", "FormulaIn", "EndDt"))
        ds.cParticipantProfileList.Add(Loaded(New cParticipantProfile With {.ID = Guid.NewGuid(), .ParticipantTypeCd = "C"},
            "ID", "ParticipantTypeCd", "SpecialDietIn", "MinAgeMoNr", "MaxAgeMoNr", "Status", "BFLevelCd", "CombineAverageIn"))
    End Sub

    <Fact>
    Public Sub UnchangedDatasetNeedsNoSaveAndEmptiesOut()
        ' With every value equal to its record and no deleted list filled, nothing needs saving,
        ' and RemoveUnchanged returns True while it empties the top-level lists.
        Assert.False(ds.CheckIfSaveNeeded())
        Assert.True(ds.RemoveUnchanged())
        Assert.Empty(ds.cModelRxList)
        Assert.Empty(ds.cProdContainerModelList)
        Assert.Empty(ds.cParticipantProfileList)
    End Sub

    <Fact>
    Public Sub OneEditKeepsOnlyTheEditedLineAndItsPackage()
        ' Only this line differs from its record; the package holding it is itself unchanged yet
        ' stays as its parent, while the unchanged sibling profile and both unrelated top-level
        ' lists are dropped.
        line.FullItemQt = 3
        Assert.True(ds.CheckIfSaveNeeded())
        Assert.False(ds.RemoveUnchanged())
        Assert.Same(model, ds.cModelRxList.Single())
        Assert.Same(line, model.cModProdContainerList.Single())
        Assert.Empty(model.cModRXPartProfileList)
        Assert.Empty(ds.cProdContainerModelList)
        Assert.Empty(ds.cParticipantProfileList)
        ' Setting the value back leaves nothing to save.
        line.FullItemQt = 2
        ' The check compares current values with the recorded ones rather than noting that a
        ' setter ran, which is why restoring 2 ends the need to save.
        Assert.False(ds.CheckIfSaveNeeded())
    End Sub

    <Fact>
    Public Sub DeletionsOfSavedItemsAreKeptAndOfNewOnesDropped()
        ' Moving a loaded profile from the live list to the deleted list is a change by itself, as
        ' that profile was loaded from a saved state.
        Dim saved = model.cModRXPartProfileList(0)
        model.cModRXPartProfileList.Clear()
        model.cModRXPartProfileDeletedList.Add(saved)
        Assert.True(ds.CheckIfSaveNeeded())
        ' This container never passed through Loaded and counts as never saved, so its deletion
        ' needs no save and RemoveUnchanged drops it, while the loaded profile's deletion stays.
        ds.cProdContainerModelDeletedList.Add(New cProdContainerModel With {.ID = Guid.NewGuid()})
        Assert.False(ds.RemoveUnchanged())
        Assert.Same(saved, model.cModRXPartProfileDeletedList.Single())
        Assert.Empty(ds.cProdContainerModelDeletedList)
        ' Emptying the deleted list again leaves the dataset as loaded, so nothing needs saving
        ' before the new line is added.
        model.cModRXPartProfileDeletedList.Clear()
        Assert.False(ds.CheckIfSaveNeeded())
        ' A new line needs a save though no loaded value changed.
        model.cModProdContainerList.Add(New cModProdContainer(True, model.ID, "ALL"))
        Assert.True(ds.CheckIfSaveNeeded())
    End Sub

End Class
