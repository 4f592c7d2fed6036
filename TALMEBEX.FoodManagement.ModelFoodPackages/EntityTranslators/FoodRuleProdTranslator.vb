Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.FoodManagement.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services

Namespace EntityTranslators
    ''' <summary>
    ''' Maps the products of a food rule between the business and service forms,
    ''' stamping both creation and last modification.
    ''' </summary>
    Public Class FoodRuleProdTranslator
        Inherits EntityMapperTranslator(Of cFoodRuleProd, FoodRuleProd)
#Region "Class Data"
        Private _stfpId As Guid
        Private _users As Dictionary(Of Guid, String)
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
        ''' Supplying the staff ID and name map here avoids login service lookups.
        ''' </summary>
        Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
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

        ''' <summary>
        ''' The name map is fetched lazily on first use. An unknown staff ID gives an empty name.
        ''' </summary>
        Private Function GetUserName(id As Guid) As String
            Dim result As String = String.Empty
            If _users Is Nothing Then
                Dim svc As ILoginService = New LoginService()
                _users = svc.GetUserNames()
            End If
            If Not (_users Is Nothing) AndAlso _users.ContainsKey(id) Then
                result = _users(id)
            End If
            Return result
        End Function

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cFoodRuleProd) As FoodRuleProd
            Dim svcObj As New FoodRuleProd
            svcObj.isNew = value.isNew
            svcObj.isChanged = value.isChanged
            svcObj.ID = value.ID
            svcObj.FDR_ID = value.FDR_ID
            svcObj.Prod_ID = value.Prod_ID
            svcObj.NutritionalEqNr = value.NutritionalEqNr
            ' A new row takes the current user and UTC now as its insert stamp; an existing row
            ' keeps the one it was loaded with.
            If value.isNew Then
                svcObj.InsertStfpID = GetStfpID()
                svcObj.InsertDt = DateTime.UtcNow
            Else
                svcObj.InsertStfpID = value.InsertStfpID
                svcObj.InsertDt = value.InsertDt
            End If
            ' New rows also count as modified; unchanged rows keep their stored modify stamp.
            If value.isChanged Or value.isNew Then
                svcObj.ModifyStfpID = GetStfpID()
                svcObj.ModifyDt = DateTime.UtcNow
            Else
                svcObj.ModifyStfpID = value.ModifyStfpID
                svcObj.ModifyDt = value.ModifyDt
            End If
            Return svcObj
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As FoodRuleProd) As cFoodRuleProd
            Dim busObj As New cFoodRuleProd
            ' The stored values are recorded in OriginalValues; the display fields are not.
            busObj.OriginalValues.Clear()
            busObj.ID = value.ID
            busObj.OriginalValues.Add("ID", value.ID)
            busObj.FDR_ID = value.FDR_ID
            busObj.OriginalValues.Add("FDR_ID", value.FDR_ID)
            busObj.Prod_ID = value.Prod_ID
            busObj.OriginalValues.Add("Prod_ID", value.Prod_ID)
            busObj.NutritionalEqNr = value.NutritionalEqNr
            busObj.OriginalValues.Add("NutritionalEqNr", value.NutritionalEqNr)
            busObj.InsertStfpID = value.InsertStfpID
            busObj.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            busObj.InsertDt = value.InsertDt
            busObj.OriginalValues.Add("InsertDt", value.InsertDt)
            busObj.LocalInsertDt = value.InsertDt.ToLocalTime
            busObj.ModifyStfpID = value.ModifyStfpID
            busObj.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            busObj.ModifiedUserName = GetUserName(value.ModifyStfpID)
            busObj.ModifyDt = value.ModifyDt
            busObj.OriginalValues.Add("ModifyDt", value.ModifyDt)
            busObj.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            busObj.LocalModifiedDt = value.ModifyDt.ToLocalTime
            busObj.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
            Return busObj
        End Function
    End Class
End Namespace
