Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.FoodManagement.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services

Namespace EntityTranslators
    ''' <summary>
    ''' Maps the participant profiles of a food rule between the business and service forms. Only
    ''' creation stamps are carried, since this record has no modify fields.
    ''' </summary>
    Public Class FoodRulePartProfileTranslator
        Inherits EntityMapperTranslator(Of cFoodRulePartProfile, FoodRulePartProfile)
#Region "Class Data"
        Private _stfpId As Guid
#End Region
#Region "Class Properties"
        Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal Value As Guid)
                _stfpId = Value
            End Set
        End Property

#End Region
        Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Supplying the staff ID here avoids login service lookups. The name map is not needed,
        ''' as there is no modifying user to show.
        ''' </summary>
        Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
        End Sub
        ''' <summary>
        ''' An unset ID falls back to the login service's current user on each call.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim sid As Guid = Guid.Empty
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim svc As ILoginService = New LoginService()
                sid = svc.GetStfpID()
            Else
                sid = _stfpId
            End If
            Return sid
        End Function

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cFoodRulePartProfile) As FoodRulePartProfile
            Dim svcObj As New FoodRulePartProfile
            svcObj.isNew = value.isNew
            svcObj.isChanged = value.isChanged
            svcObj.ID = value.ID
            svcObj.FDR_ID = value.FDR_ID
            svcObj.PPro_ID = value.PPro_ID
            svcObj.Status = value.Status
            ' A new row takes the current user and UTC now as its insert stamp; an existing row
            ' keeps the one it was loaded with.
            If value.isNew Then
                svcObj.InsertStfpID = GetStfpID()
                svcObj.InsertDt = DateTime.UtcNow
            Else
                svcObj.InsertStfpID = value.InsertStfpID
                svcObj.InsertDt = value.InsertDt
            End If
            Return svcObj
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As FoodRulePartProfile) As cFoodRulePartProfile
            Dim busObj As New cFoodRulePartProfile
            ' The stored values are recorded in OriginalValues; the local display copy is not.
            busObj.OriginalValues.Clear()
            busObj.ID = value.ID
            busObj.OriginalValues.Add("ID", value.ID)
            busObj.FDR_ID = value.FDR_ID
            busObj.OriginalValues.Add("FDR_ID", value.FDR_ID)
            busObj.PPro_ID = value.PPro_ID
            busObj.OriginalValues.Add("PPro_ID", value.PPro_ID)
            busObj.Status = value.Status
            busObj.OriginalValues.Add("Status", value.Status)
            busObj.InsertStfpID = value.InsertStfpID
            busObj.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            busObj.InsertDt = value.InsertDt
            busObj.OriginalValues.Add("InsertDt", value.InsertDt)
            busObj.LocalInsertDt = value.InsertDt.ToLocalTime
            Return busObj
        End Function
    End Class
End Namespace
