Imports TALMEBEX.FoodManagement.ModelFoodPackages.EntityTranslators
Imports TALMEBEX.FoodManagement.ModelFoodPackages.[Interface].BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.FoodManagement.BusinessObjects

''' <summary>
''' The server stand-in's datasets through the translators the presenters register (same set, same
''' login values), into client entities and back.
''' </summary>
Public Class TranslationTests

    ''' <summary>
    ''' This is the staff ID that the seed rows are stamped with. Rows that are not edited must come
    ''' back still carrying it.
    ''' </summary>
    Private Shared ReadOnly SeedStaff As New Guid("11111111-0000-0000-0000-000000000002")
    Private ReadOnly login As New TALMEBEX.LoginController.Services.LoginService()
    Private ReadOnly server As New TALMEBEX.FoodManagementProxyService.FoodManagementServer()
    Private ReadOnly translator As New EntityTranslatorService()

    Public Sub New()
        ' Row translators take the logged-in staff ID and the user-name map, and the two dataset
        ' translators take the session ID. Registering all of them on one service lets Translate
        ' convert a dataset together with its nested lists.
        Dim stfp As Guid = login.GetStfpID, users As Dictionary(Of Guid, String) = login.GetUserNames
        For Each t As IEntityTranslator In New IEntityTranslator() {New ModelDatsetTranslator(login.GetSessionID),
                New ModelRxTranslator(stfp, users), New ModProdContainerTranslator(stfp, users), New ModRXPartProfileTranslator(stfp, users),
                New ParticipantProfileTranslator(stfp, users), New ProdContainerModelTranslator(stfp, users),
                New FIRebateRateModelTranslator(stfp, users), New DetailProductModelTranslator(stfp, users),
                New UPCRebateRateModelTranslator(stfp, users), New FoodRulePartProfileTranslator(stfp, users),
                New FoodRuleProdTranslator(stfp, users), New FoodRulesDatasetTranslator(login.GetSessionID),
                New FoodRuleTranslator(stfp, users), New ProductCategoryTranslator(stfp, users)}
            translator.RegisterEntityTranslator(t)
        Next
    End Sub

    <Fact>
    Public Sub LoadedModelsAreUnchangedAndOneEditIsSentBackStamped()
        Dim ds As cModelDatsetEntity = translator.Translate(Of cModelDatsetEntity)(server.GetModels())
        Assert.Equal(4, ds.cModelRxList.Count)
        Assert.NotEmpty(ds.cProdContainerModelList)
        ' A dataset that has just been translated reports no pending save, so translating does not
        ' mark anything as changed.
        Assert.False(ds.CheckIfSaveNeeded())
        Assert.Equal("Sam Ortiz", ds.cModelRxList(0).ModifiedUserName)

        Dim edited As cModelRx = ds.cModelRxList.Single(Function(m) m.Name = "Child Extra Milk")
        edited.FullChecksNr = 2
        Assert.True(ds.CheckIfSaveNeeded())
        ' Exactly one package reports a change after the edit, and the dataset's flag follows it.
        Assert.Same(edited, ds.cModelRxList.Single(Function(m) m.CheckIfSaveNeeded()))
        ' The edit does not spread to the containers.
        Assert.False(ds.cProdContainerModelList.Any(Function(c) c.CheckIfSaveNeeded()))

        Dim sent As ModelDatsetEntity = translator.Translate(Of ModelDatsetEntity)(ds)
        ' The session ID from login is placed on the dataset that is sent back.
        Assert.Equal(login.GetSessionID, sent.SessionID)
        Dim changed As ModelRx = sent.ModelRxList.Single(Function(m) m.isChanged)
        Assert.Equal(edited.ID, changed.ID)
        ' The row came from the server, so it is sent as changed, not new.
        Assert.False(changed.isNew)
        Assert.Equal(CType(2, Byte?), changed.FullChecksNr)
        Assert.Equal(login.GetStfpID, changed.ModifyStfpID)
        ' The modify stamp is the current UTC time, allowing up to one minute of lag.
        Assert.InRange(changed.ModifyDt, Date.UtcNow.AddMinutes(-1), Date.UtcNow)
        ' The insert stamp keeps the seed staff rather than the logged-in one.
        Assert.Equal(SeedStaff, changed.InsertStfpID)
        ' The edited package's food lines go back neither new nor changed.
        Assert.False(changed.ModProdContainerList.Any(Function(l) l.isNew OrElse l.isChanged))
        ' The other packages go back with the stamps and dates they were stored with.
        Dim stored As ModelRx() = server.GetModels().ModelRxList
        For Each other As ModelRx In sent.ModelRxList.Where(Function(m) m.ID <> edited.ID)
            ' Each untouched package is compared with a fresh read from the server.
            Dim was As ModelRx = stored.Single(Function(m) m.ID = other.ID)
            Assert.False(other.isNew OrElse other.isChanged)
            Assert.Equal(SeedStaff, other.ModifyStfpID)
            Assert.Equal(was.ModifyDt, other.ModifyDt)
            Assert.Equal(was.EffectiveDt, other.EffectiveDt)
            Assert.Equal(was.EndDt, other.EndDt)
        Next

        ' The save is read back to show that the new count and modify stamp were stored.
        server.SaveModels(sent)
        Dim saved As ModelRx = server.GetModels().ModelRxList.Single(Function(m) m.ID = edited.ID)
        Assert.Equal(CType(2, Byte?), saved.FullChecksNr)
        Assert.Equal(login.GetStfpID, saved.ModifyStfpID)
    End Sub

    <Fact>
    Public Sub FoodRulesArriveWithTheirProfilesAndProducts()
        Dim rules As cFoodRulesDatasetEntity = translator.Translate(Of cFoodRulesDatasetEntity)(server.GetFoodRules())
        Assert.Equal(7, rules.cFoodRuleList.Count)
        ' The dataset holds 7 rules, 7 profiles and 6 categories.
        Assert.Equal(7, rules.cParticipantProfileList.Count)
        Assert.Equal(6, rules.cProductCategoryList.Count)
        For Each rule As cFoodRule In rules.cFoodRuleList
            Assert.NotEmpty(rule.cFoodRulePartProfileList)
            Assert.NotEmpty(rule.cFoodRuleProdList)
            ' Each child row carries its own rule's ID in FDR_ID.
            Assert.True(rule.cFoodRulePartProfileList.All(Function(p) p.FDR_ID = rule.ID) AndAlso rule.cFoodRuleProdList.All(Function(p) p.FDR_ID = rule.ID))
        Next
        Dim milk As cFoodRule = rules.cFoodRuleList.Single(Function(r) r.Name = "Milk - Women and Children")
        Assert.Equal({"f0000000-0000-0000-0000-000000000004", "f0000000-0000-0000-0000-000000000005", "f0000000-0000-0000-0000-000000000006"},
                     milk.cFoodRulePartProfileList.Select(Function(p) p.PPro_ID.ToString()).OrderBy(Function(s) s))
        Assert.Equal({"d0000000-0000-0000-0000-000000000001", "d0000000-0000-0000-0000-000000000002"},
                     milk.cFoodRuleProdList.Select(Function(p) p.Prod_ID.ToString()).OrderBy(Function(s) s))
        ' Like the models, the rules arrive neither new nor changed.
        Assert.False(rules.cFoodRuleList.Any(Function(r) r.isNew OrElse r.isChanged))
    End Sub

End Class
