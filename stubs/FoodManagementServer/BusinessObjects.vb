' Stand-in for the food management server's data contracts (TALMEBEX.Services.FoodManagement.BusinessObjects):
' the members that the module's translators read and write. Lists are arrays and never Nothing.
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace TALMEBEX.Services.Base.BusinessObjects
    ''' <summary>The row state that the client sends with every row.</summary>
    <Serializable()>
    Public Class ServiceBusinessObject
        Public Property isNew As Boolean
        Public Property isChanged As Boolean
    End Class
End Namespace

Namespace TALMEBEX.Services.FoodManagement.BusinessObjects

    <Serializable()>
    Public Class ModelDatsetEntity
        Public Property SessionID As Guid
        Public Property ModelRxList As ModelRx() = New ModelRx() {}
        Public Property ModelRxDeletedList As ModelRx() = New ModelRx() {}
        Public Property ProdContainerModelList As ProdContainerModel() = New ProdContainerModel() {}
        Public Property ProdContainerModelDeletedList As ProdContainerModel() = New ProdContainerModel() {}
        Public Property ParticipantProfileList As ParticipantProfile() = New ParticipantProfile() {}
        Public Property ParticipantProfileDeletedList As ParticipantProfile() = New ParticipantProfile() {}
        Public Property ServiceMessages As String() = New String() {}
    End Class

    <Serializable()>
    Public Class ModelRx
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property Name As String
        Public Property FullChecksNr As Byte?
        Public Property Partial2ChecksNr As Byte?
        Public Property Partial1ChecksNr As Byte?
        Public Property DisplaySeqNr As Byte
        Public Property FullFormulaChecksNr As Byte?
        Public Property Partial2FormulaChecksNr As Byte?
        Public Property Partial1FormulaChecksNr As Byte?
        Public Property EffectiveDt As DateTimeOffset
        Public Property EndDt As DateTimeOffset
        Public Property InsertStfpID As Guid
        Public Property InsertDt As DateTime
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As DateTime
        Public Property ModRXPartProfileList As ModRXPartProfile() = New ModRXPartProfile() {}
        Public Property ModRXPartProfileDeletedList As ModRXPartProfile() = New ModRXPartProfile() {}
        Public Property ModProdContainerList As ModProdContainer() = New ModProdContainer() {}
        Public Property ModProdContainerDeletedList As ModProdContainer() = New ModProdContainer() {}
    End Class

    <Serializable()>
    Public Class ModProdContainer
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property MRx_ID As Guid
        Public Property PCon_ID As Guid
        Public Property OddEvenCd As String
        Public Property StartFINr As Byte?
        Public Property FullItemQt As Decimal
        Public Property Partial2ItemQt As Decimal
        Public Property Partial1ItemQt As Decimal
        Public Property InsertStfpID As Guid
        Public Property InsertDt As DateTime
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As DateTime
    End Class

    <Serializable()>
    Public Class ModRXPartProfile
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property MRx_ID As Guid
        Public Property PPro_ID As Guid
        Public Property DefaultModelIn As Boolean
        Public Property InsertStfpID As Guid
        Public Property InsertDt As DateTime
    End Class

    <Serializable()>
    Public Class ParticipantProfile
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property ParticipantTypeCd As String
        Public Property SpecialDietIn As Boolean
        Public Property MultiplesIn As Boolean
        Public Property MinAgeMoNr As Byte?
        Public Property MaxAgeMoNr As Byte?
        Public Property FoodPackageSwitchIn As Boolean
        Public Property Status As String
        Public Property BFLevelCd As String
        Public Property CombineAverageIn As Boolean
        Public Property InsertStfpID As Guid
        Public Property InsertDt As DateTime
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As DateTime
    End Class

    <Serializable()>
    Public Class ProdContainerModel
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property Prod_ID As Guid
        Public Property UnitsPerContainerNr As Decimal
        Public Property ContainerSizeCd As String
        Public Property FIDc As String
        Public Property PreparedSizeNr As Decimal?
        Public Property OPCon_ID As Guid?
        Public Property OPCon_OptEquivalentRt As Decimal?
        Public Property MaxOverridePriceAmt As Decimal?
        Public Property MinOverridePriceAmt As Decimal?
        Public Property FC_ID As Guid
        Public Property Name As String
        Public Property SubCategoryNr As Short
        Public Property UOMCd As String
        Public Property FormulaTypeCd As String
        Public Property InfantFoodIn As Boolean
        Public Property AutoSplitAcrossFIIn As Boolean
        Public Property CategoryNr As Byte
        Public Property FormulaIn As Boolean
        Public Property ExemptInfantFormulaIn As Boolean?
        Public Property MedicalFoodIn As Boolean?
        Public Property DirectShipCandidateIn As Boolean
        Public Property PriceResendIn As Boolean
        Public Property CashValueVoucherIn As Boolean?
        Public Property CombineAverageIn As Boolean
        Public Property ProrateToZeroIn As Boolean
        Public Property Prorate2Pct As Decimal
        Public Property Prorate1Pct As Decimal
        Public Property MinimumIssuanceNr As Decimal
        Public Property MultiplierIssuanceNr As Decimal?
        Public Property DecimalBasedIssuanceCd As String
        Public Property EffectiveDt As DateTimeOffset
        Public Property EndDt As DateTimeOffset
        Public Property ShortName As String
        Public Property ProdEffDt As DateTimeOffset
        Public Property ProdEdDt As DateTimeOffset
        Public Property ProdShortName As String
        Public Property CatEffDt As DateTimeOffset
        Public Property CatEndDt As DateTimeOffset
        Public Property FIRebateRateModelList As FIRebateRateModel() = New FIRebateRateModel() {}
        Public Property FIRebateRateModelDeletedList As FIRebateRateModel() = New FIRebateRateModel() {}
        Public Property DetailProductModelList As DetailProductModel() = New DetailProductModel() {}
        Public Property DetailProductModelDeletedList As DetailProductModel() = New DetailProductModel() {}
    End Class

    ''' <summary>An FI rebate rate of a product container.</summary>
    <Serializable()>
    Public Class FIRebateRateModel
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property PCon_ID As Guid
        Public Property RebateRt As Decimal?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As DateTime
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As DateTime
    End Class

    ''' <summary>A detail product (one UPC or PLU) of a product container, with its UPC rebate rates.</summary>
    <Serializable()>
    Public Class DetailProductModel
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property PCon_ID As Guid
        Public Property UPCPLUCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As DateTime
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As DateTime
        Public Property UPCRebateRateModelList As UPCRebateRateModel() = New UPCRebateRateModel() {}
        Public Property UPCRebateRateModelDeletedList As UPCRebateRateModel() = New UPCRebateRateModel() {}
    End Class

    <Serializable()>
    Public Class UPCRebateRateModel
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property DP_ID As Guid
        Public Property RebateRt As Decimal?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As DateTime
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As DateTime
    End Class

    <Serializable()>
    Public Class ProductCategory
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property FC_ID As Guid
        Public Property Name As String
        Public Property SubCategoryNr As Short
        Public Property CategoryNr As Byte
    End Class

    <Serializable()>
    Public Class FoodRulesDatasetEntity
        Public Property SessionID As Guid
        Public Property FoodRuleList As FoodRule() = New FoodRule() {}
        Public Property FoodRuleDeletedList As FoodRule() = New FoodRule() {}
        Public Property ParticipantProfileList As ParticipantProfile() = New ParticipantProfile() {}
        Public Property ParticipantProfileDeletedList As ParticipantProfile() = New ParticipantProfile() {}
        Public Property ProductCategoryList As ProductCategory() = New ProductCategory() {}
        Public Property ProductCategoryDeletedList As ProductCategory() = New ProductCategory() {}
        Public Property ServiceMessages As String() = New String() {}
    End Class

    ''' <summary>A food rule: limits on the nutritional equivalents of its products for its participant profiles.</summary>
    <Serializable()>
    Public Class FoodRule
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property Name As String
        Public Property MaxConstraintNr As Decimal
        Public Property Partial2ConstraintNr As Decimal
        Public Property Partial1ConstraintNr As Decimal
        Public Property EffectiveDt As DateTimeOffset
        Public Property EndDt As DateTimeOffset
        Public Property InsertStfpID As Guid
        Public Property InsertDt As DateTime
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As DateTime
        Public Property FoodRulePartProfileList As FoodRulePartProfile() = New FoodRulePartProfile() {}
        Public Property FoodRulePartProfileDeletedList As FoodRulePartProfile() = New FoodRulePartProfile() {}
        Public Property FoodRuleProdList As FoodRuleProd() = New FoodRuleProd() {}
        Public Property FoodRuleProdDeletedList As FoodRuleProd() = New FoodRuleProd() {}
    End Class

    <Serializable()>
    Public Class FoodRulePartProfile
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property FDR_ID As Guid
        Public Property PPro_ID As Guid
        Public Property Status As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As DateTime
    End Class

    <Serializable()>
    Public Class FoodRuleProd
        Inherits ServiceBusinessObject
        Public Property ID As Guid
        Public Property FDR_ID As Guid
        Public Property Prod_ID As Guid
        Public Property NutritionalEqNr As Decimal
        Public Property InsertStfpID As Guid
        Public Property InsertDt As DateTime
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As DateTime
    End Class

End Namespace

Namespace TALMEBEX.FoodManagementProxyService
    ''' <summary>The food management server as the module calls it.</summary>
    Public Interface IFoodManagementProxyService
        Function GetModels() As TALMEBEX.Services.FoodManagement.BusinessObjects.ModelDatsetEntity
        Function SaveModels(ByVal data As TALMEBEX.Services.FoodManagement.BusinessObjects.ModelDatsetEntity) As TALMEBEX.Services.FoodManagement.BusinessObjects.ModelDatsetEntity
        Function GetFoodRules() As TALMEBEX.Services.FoodManagement.BusinessObjects.FoodRulesDatasetEntity
    End Interface
End Namespace
