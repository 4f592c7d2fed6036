' Converts product container records in both directions between the client business entity and the
' service entity that the base mapper translator pairs. BusinessToService copies every field back.
' For each date it sends the value exactly as originally saved unless the user changed it.
' ServiceToBusiness builds the client entity and records a name-to-value snapshot in
' OriginalValues. It exposes each date in local time while keeping the saved value and its date
' part. Both directions pass the nested rebate-rate and detail-product lists, live and deleted,
' through the shared translator service. The optional constructor presets a stfp id and a
' user-name map, and the private helpers fall back to a new LoginService when these are not
' preset.
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.FoodManagement.BusinessObjects
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
    ''' <summary>
    ''' Entity Translator from Business client entity to service entity
    ''' </summary>
    Public Class ProdContainerModelTranslator
        Inherits EntityMapperTranslator(Of cProdContainerModel, ProdContainerModel)

#Region " Constructors "

        ''' <summary>
        ''' Default construtor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Constructor that can define the values for the StfpID and other services values.
        ''' </summary>
        ''' <param name="stfpId">Identifier of the stfp that will be used as default value</param>
        ''' <param name="users">Dictionary of userId and userName to be used as default values</param>
        ''' <remarks>Some businees rules need this values as default values</remarks>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            ' Presets the fallback inputs. Passing Guid.Empty here still leaves GetStfpID asking
            ' the login service.
            _stfpId = stfpId
            ' A Nothing map is allowed; GetUserName then loads the names on first use.
            _users = users
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Holds Guid.Empty until the constructor or the StfpID setter assigns it, and Guid.Empty
        ''' means "not preset" to GetStfpID.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Get or set the logged user stfp
        ''' </summary>
        ''' <value>Stfp identifier</value>
        ''' <remarks>Default value to use in some business rules</remarks>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                ' No validation: setting Guid.Empty switches GetStfpID back to querying the login
                ' service.
                _stfpId = value
            End Set
        End Property

        ''' <summary>
        ''' Get logged user stfpID.
        ''' </summary>
        ''' <returns>Stfp identifier</returns>
        ''' <remarks></remarks>
        Private Function GetStfpID() As Guid
            ' For a Guid, Nothing is the same value as Guid.Empty.
            Dim returnValue As Guid = Nothing
            ' Both tests check the same empty value, because a Guid structure compared with
            ' Nothing equals Guid.Empty. Any preset non-empty id wins over the login service.
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                ' A new LoginService is created on every call with an empty id, and its answer is
                ' not stored in _stfpId, so repeated calls query again.
                Dim loginService As ILoginService = New LoginService
                returnValue = loginService.GetStfpID
            Else
                returnValue = _stfpId
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' Cache of user id to display name, shared by every GetUserName call on this translator
        ''' instance.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)
        ''' <summary>
        ''' Return the UserName for the received ID.
        ''' </summary>
        ''' <param name="id">Identifier of the user that want to get the UserName.</param>
        ''' <returns>UserName</returns>
        ''' <remarks></remarks>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim returnValue As String = String.Empty
            ' Loads the names lazily, at most once while the service returns a map; if it returns
            ' Nothing, the next call tries again.
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                _users = loginService.GetUserNames()
            End If
            ' An unknown id, or a missing map, yields an empty string rather than an error, so
            ' callers can display the result directly.
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                returnValue = _users(id)
            End If
            Return returnValue
        End Function

#End Region

#Region " Methods "

        ''' <summary>
        ''' Convert the <see cref="cProdContainerModel">business object</see> on a <see cref="ProdContainerModel">service object</see>
        ''' </summary>
        ''' <param name="service">service whit the translators implemented</param>
        ''' <param name="value"><see cref="cProdContainerModel">business object</see> to be converted</param>
        ''' <returns>Converted client entity to service entity</returns>
        ''' <remarks></remarks>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cProdContainerModel) As ProdContainerModel
            ' A fresh service entity is built on each call; the input business object is only
            ' read.
            Dim returnValue As New ProdContainerModel
            ' The state flags travel with the entity so the receiving side can tell new records
            ' from edited ones.
            returnValue.isNew = value.isNew
            returnValue.isChanged = value.isChanged

            ' Scalar fields are copied one to one in the same order ServiceToBusiness reads them;
            ' a new column must be added in both methods.
            returnValue.ID = value.ID
            returnValue.Prod_ID = value.Prod_ID
            returnValue.UnitsPerContainerNr = value.UnitsPerContainerNr
            returnValue.ContainerSizeCd = value.ContainerSizeCd
            returnValue.FIDc = value.FIDc
            returnValue.PreparedSizeNr = value.PreparedSizeNr
            returnValue.OPCon_ID = value.OPCon_ID
            returnValue.OPCon_OptEquivalentRt = value.OPCon_OptEquivalentRt
            returnValue.MaxOverridePriceAmt = value.MaxOverridePriceAmt
            returnValue.MinOverridePriceAmt = value.MinOverridePriceAmt
            returnValue.FC_ID = value.FC_ID
            returnValue.Name = value.Name
            returnValue.SubCategoryNr = value.SubCategoryNr
            returnValue.UOMCd = value.UOMCd
            returnValue.FormulaTypeCd = value.FormulaTypeCd
            returnValue.InfantFoodIn = value.InfantFoodIn
            returnValue.AutoSplitAcrossFIIn = value.AutoSplitAcrossFIIn
            returnValue.CategoryNr = value.CategoryNr
            returnValue.FormulaIn = value.FormulaIn
            returnValue.ExemptInfantFormulaIn = value.ExemptInfantFormulaIn
            returnValue.MedicalFoodIn = value.MedicalFoodIn
            returnValue.DirectShipCandidateIn = value.DirectShipCandidateIn
            returnValue.PriceResendIn = value.PriceResendIn
            returnValue.CashValueVoucherIn = value.CashValueVoucherIn
            returnValue.CombineAverageIn = value.CombineAverageIn
            returnValue.ProrateToZeroIn = value.ProrateToZeroIn
            returnValue.Prorate2Pct = value.Prorate2Pct
            returnValue.Prorate1Pct = value.Prorate1Pct
            returnValue.MinimumIssuanceNr = value.MinimumIssuanceNr
            returnValue.MultiplierIssuanceNr = value.MultiplierIssuanceNr
            returnValue.DecimalBasedIssuanceCd = value.DecimalBasedIssuanceCd

            ' The value as loaded is converted to local time again to match how ServiceToBusiness
            ' filled EffectiveDt.
            Dim asSaved As DateTimeOffset = value.EffectiveDtAsSaved
            asSaved = asSaved.ToLocalTime()
            ' DateTimeOffset equality compares the instant, so an untouched date matches. Example:
            ' saved 10:00 +00:00 was shown as 05:00 -05:00; if unchanged, the saved value with its
            ' +00:00 offset is sent back, but if the user set 06:00 -05:00 the edited value is
            ' sent.
            If asSaved.Equals(value.EffectiveDt) Then
                returnValue.EffectiveDt = value.EffectiveDtAsSaved
            Else
                returnValue.EffectiveDt = value.EffectiveDt
            End If

            ' asSaved is reused for each date pair; every pair repeats the compare-and-choose step
            ' above.
            asSaved = value.EndDtAsSaved
            asSaved = asSaved.ToLocalTime()
            If asSaved.Equals(value.EndDt) Then
                returnValue.EndDt = value.EndDtAsSaved
            Else
                returnValue.EndDt = value.EndDt
            End If

            returnValue.ShortName = value.ShortName

            ' Same choice for the product effective date.
            asSaved = value.ProdEffDtAsSaved
            asSaved = asSaved.ToLocalTime()
            If asSaved.Equals(value.ProdEffDt) Then
                returnValue.ProdEffDt = value.ProdEffDtAsSaved
            Else
                returnValue.ProdEffDt = value.ProdEffDt
            End If

            ' Same choice for the product end date.
            asSaved = value.ProdEdDtAsSaved
            asSaved = asSaved.ToLocalTime()
            If asSaved.Equals(value.ProdEdDt) Then
                returnValue.ProdEdDt = value.ProdEdDtAsSaved
            Else
                returnValue.ProdEdDt = value.ProdEdDt
            End If

            returnValue.ProdShortName = value.ProdShortName

            ' Same choice for the category effective date.
            asSaved = value.CatEffDtAsSaved
            asSaved = asSaved.ToLocalTime()
            If asSaved.Equals(value.CatEffDt) Then
                returnValue.CatEffDt = value.CatEffDtAsSaved
            Else
                returnValue.CatEffDt = value.CatEffDt
            End If

            ' Same choice for the category end date.
            asSaved = value.CatEndDtAsSaved
            asSaved = asSaved.ToLocalTime()
            If asSaved.Equals(value.CatEndDt) Then
                returnValue.CatEndDt = value.CatEndDtAsSaved
            Else
                returnValue.CatEndDt = value.CatEndDt
            End If

            ' The client list is turned into an array and handed to the translator service, which
            ' maps each element to its service type. The deleted items travel in their own list,
            ' separate from the live ones.
            returnValue.FIRebateRateModelList = service.Translate(Of FIRebateRateModel())(value.cFIRebateRateModelList.ToArray)
            returnValue.FIRebateRateModelDeletedList = service.Translate(Of FIRebateRateModel())(value.cFIRebateRateModelDeletedList.ToArray)

            ' Detail products follow the same pattern, with live and deleted lists translated
            ' separately.
            returnValue.DetailProductModelList = service.Translate(Of DetailProductModel())(value.cDetailProductModelList.ToArray)
            returnValue.DetailProductModelDeletedList = service.Translate(Of DetailProductModel())(value.cDetailProductModelDeletedList.ToArray)
            Return returnValue

        End Function

        ''' <summary>
        ''' Convert the <see cref="ProdContainerModel">service object</see> on a <see cref="cProdContainerModel">business object</see> 
        ''' </summary>
        ''' <param name="service">Service whit the translators implemented</param>
        ''' <param name="value"><see cref="ProdContainerModel">service object</see> to be converted</param>
        ''' <returns>Converted service object to business entity</returns>
        ''' <remarks></remarks>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As ProdContainerModel) As cProdContainerModel
            ' The client entity is built from scratch, so its snapshot reflects only this load.
            Dim returnValue As New cProdContainerModel

            ' Emptied first so that the snapshot holds exactly the keys added below.
            returnValue.OriginalValues.Clear()
            returnValue.ID = value.ID
            ' Each snapshot key is the property name, paired with the value just assigned, so
            ' later code can compare current values against these originals.
            returnValue.OriginalValues.Add("ID", value.ID)
            returnValue.Prod_ID = value.Prod_ID
            returnValue.OriginalValues.Add("Prod_ID", value.Prod_ID)
            returnValue.UnitsPerContainerNr = value.UnitsPerContainerNr
            returnValue.OriginalValues.Add("UnitsPerContainerNr", value.UnitsPerContainerNr)
            returnValue.ContainerSizeCd = value.ContainerSizeCd
            returnValue.OriginalValues.Add("ContainerSizeCd", value.ContainerSizeCd)
            returnValue.FIDc = value.FIDc
            returnValue.OriginalValues.Add("FIDc", value.FIDc)
            returnValue.PreparedSizeNr = value.PreparedSizeNr
            returnValue.OriginalValues.Add("PreparedSizeNr", value.PreparedSizeNr)
            returnValue.OPCon_ID = value.OPCon_ID
            returnValue.OriginalValues.Add("OPCon_ID", value.OPCon_ID)
            returnValue.OPCon_OptEquivalentRt = value.OPCon_OptEquivalentRt
            returnValue.OriginalValues.Add("OPCon_OptEquivalentRt", value.OPCon_OptEquivalentRt)
            returnValue.MaxOverridePriceAmt = value.MaxOverridePriceAmt
            returnValue.OriginalValues.Add("MaxOverridePriceAmt", value.MaxOverridePriceAmt)
            returnValue.MinOverridePriceAmt = value.MinOverridePriceAmt
            returnValue.OriginalValues.Add("MinOverridePriceAmt", value.MinOverridePriceAmt)
            returnValue.FC_ID = value.FC_ID
            returnValue.OriginalValues.Add("FC_ID", value.FC_ID)
            returnValue.Name = value.Name
            returnValue.OriginalValues.Add("Name", value.Name)
            returnValue.SubCategoryNr = value.SubCategoryNr
            returnValue.OriginalValues.Add("SubCategoryNr", value.SubCategoryNr)
            returnValue.UOMCd = value.UOMCd
            returnValue.OriginalValues.Add("UOMCd", value.UOMCd)
            returnValue.FormulaTypeCd = value.FormulaTypeCd
            returnValue.OriginalValues.Add("FormulaTypeCd", value.FormulaTypeCd)
            returnValue.InfantFoodIn = value.InfantFoodIn
            returnValue.OriginalValues.Add("InfantFoodIn", value.InfantFoodIn)
            returnValue.AutoSplitAcrossFIIn = value.AutoSplitAcrossFIIn
            returnValue.OriginalValues.Add("AutoSplitAcrossFIIn", value.AutoSplitAcrossFIIn)
            returnValue.CategoryNr = value.CategoryNr
            returnValue.OriginalValues.Add("CategoryNr", value.CategoryNr)
            returnValue.FormulaIn = value.FormulaIn
            returnValue.OriginalValues.Add("FormulaIn", value.FormulaIn)
            returnValue.ExemptInfantFormulaIn = value.ExemptInfantFormulaIn
            returnValue.OriginalValues.Add("ExemptInfantFormulaIn", value.ExemptInfantFormulaIn)
            returnValue.MedicalFoodIn = value.MedicalFoodIn
            returnValue.OriginalValues.Add("MedicalFoodIn", value.MedicalFoodIn)
            returnValue.DirectShipCandidateIn = value.DirectShipCandidateIn
            returnValue.OriginalValues.Add("DirectShipCandidateIn", value.DirectShipCandidateIn)
            returnValue.PriceResendIn = value.PriceResendIn
            returnValue.OriginalValues.Add("PriceResendIn", value.PriceResendIn)
            returnValue.CashValueVoucherIn = value.CashValueVoucherIn
            returnValue.OriginalValues.Add("CashValueVoucherIn", value.CashValueVoucherIn)
            returnValue.CombineAverageIn = value.CombineAverageIn
            returnValue.OriginalValues.Add("CombineAverageIn", value.CombineAverageIn)
            returnValue.ProrateToZeroIn = value.ProrateToZeroIn
            returnValue.OriginalValues.Add("ProrateToZeroIn", value.ProrateToZeroIn)
            returnValue.Prorate2Pct = value.Prorate2Pct
            returnValue.OriginalValues.Add("Prorate2Pct", value.Prorate2Pct)
            returnValue.Prorate1Pct = value.Prorate1Pct
            returnValue.OriginalValues.Add("Prorate1Pct", value.Prorate1Pct)
            returnValue.MinimumIssuanceNr = value.MinimumIssuanceNr
            returnValue.OriginalValues.Add("MinimumIssuanceNr", value.MinimumIssuanceNr)
            returnValue.MultiplierIssuanceNr = value.MultiplierIssuanceNr
            returnValue.OriginalValues.Add("MultiplierIssuanceNr", value.MultiplierIssuanceNr)
            returnValue.DecimalBasedIssuanceCd = value.DecimalBasedIssuanceCd
            returnValue.OriginalValues.Add("DecimalBasedIssuanceCd", value.DecimalBasedIssuanceCd)
            ' Each date gets three forms: local time for display and editing, the raw saved value
            ' for BusinessToService's comparison, and the date part of the raw value. The snapshot
            ' stores the local form, unlike scalars, which store the service value.
            returnValue.EffectiveDt = value.EffectiveDt.ToLocalTime
            returnValue.EffectiveDtAsSaved = value.EffectiveDt
            ' The date part comes from the value in its saved offset, not the local one. Example:
            ' 02:00 +00:00 is 21:00 the previous day at -05:00, yet EffectiveDtDate keeps the
            ' saved day.
            returnValue.EffectiveDtDate = value.EffectiveDt.Date
            returnValue.OriginalValues.Add("EffectiveDt", returnValue.EffectiveDt)
            ' End date handled the same way as the effective date.
            returnValue.EndDt = value.EndDt.ToLocalTime
            returnValue.EndDtAsSaved = value.EndDt
            returnValue.EndDtDate = value.EndDt.Date
            returnValue.OriginalValues.Add("EndDt", returnValue.EndDt)
            returnValue.ShortName = value.ShortName
            returnValue.OriginalValues.Add("ShortName", value.ShortName)
            ' Product effective date handled the same way.
            returnValue.ProdEffDt = value.ProdEffDt.ToLocalTime
            returnValue.ProdEffDtAsSaved = value.ProdEffDt
            returnValue.ProdEffDtDate = value.ProdEffDt.Date
            returnValue.OriginalValues.Add("ProdEffDt", returnValue.ProdEffDt)
            ' Product end date handled the same way.
            returnValue.ProdEdDt = value.ProdEdDt.ToLocalTime
            returnValue.ProdEdDtAsSaved = value.ProdEdDt
            returnValue.ProdEdDtDate = value.ProdEdDt.Date
            returnValue.OriginalValues.Add("ProdEdDt", returnValue.ProdEdDt)
            returnValue.ProdShortName = value.ProdShortName
            returnValue.OriginalValues.Add("ProdShortName", value.ProdShortName)
            ' Category effective date handled the same way.
            returnValue.CatEffDt = value.CatEffDt.ToLocalTime
            returnValue.CatEffDtAsSaved = value.CatEffDt
            returnValue.CatEffDtDate = value.CatEffDt.Date
            returnValue.OriginalValues.Add("CatEffDt", returnValue.CatEffDt)
            ' Category end date handled the same way.
            returnValue.CatEndDt = value.CatEndDt.ToLocalTime
            returnValue.CatEndDtAsSaved = value.CatEndDt
            returnValue.CatEndDtDate = value.CatEndDt.Date
            returnValue.OriginalValues.Add("CatEndDt", returnValue.CatEndDt)

            ' The service arrays are translated element by element to client types and then
            ' wrapped in ClientList, which BusinessToService later turns back into arrays.
            Dim tempList As cFIRebateRateModel() = _
                service.Translate(Of cFIRebateRateModel())(value.FIRebateRateModelList)
            returnValue.cFIRebateRateModelList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFIRebateRateModel)(tempList)

            ' The deleted rebate rates are kept in their own client list, mirroring the service
            ' entity.
            Dim tempDeletedList As cFIRebateRateModel() = _
                service.Translate(Of cFIRebateRateModel())(value.FIRebateRateModelDeletedList)
            returnValue.cFIRebateRateModelDeletedList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFIRebateRateModel)(tempDeletedList)

            ' The detail products are translated and wrapped the same way as the rebate rates.
            Dim tempList2 As cDetailProductModel() = _
               service.Translate(Of cDetailProductModel())(value.DetailProductModelList)
            returnValue.cDetailProductModelList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cDetailProductModel)(tempList2)

            ' The deleted detail products are kept in their own client list.
            Dim tempDeletedList2 As cDetailProductModel() = _
                service.Translate(Of cDetailProductModel())(value.DetailProductModelDeletedList)
            returnValue.cDetailProductModelDeletedList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cDetailProductModel)(tempDeletedList2)

            ' The returned entity carries both its current values and the OriginalValues snapshot
            ' taken from the same service data.
            Return returnValue

        End Function

#End Region

    End Class
End Namespace
