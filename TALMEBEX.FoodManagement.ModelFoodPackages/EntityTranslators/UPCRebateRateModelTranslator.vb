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
    Public Class UPCRebateRateModelTranslator
        Inherits EntityMapperTranslator(Of cUPCRebateRateModel, UPCRebateRateModel)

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
            ' An empty stfpId or a Nothing users dictionary makes GetStfpID and GetUserName fall
            ' back to LoginService.
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region " Properties "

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
                _stfpId = value
            End Set
        End Property

        ''' <summary>
        ''' Get logged user stfpID.
        ''' </summary>
        ''' <returns>Stfp identifier</returns>
        ''' <remarks></remarks>
        Private Function GetStfpID() As Guid
            ' An empty _stfpId is not cached, so LoginService is asked again on every call in that
            ' state.
            Dim returnValue As Guid = Nothing
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService
                returnValue = loginService.GetStfpID
            Else
                returnValue = _stfpId
            End If
            Return returnValue
        End Function

        Private _users As Dictionary(Of Guid, String)
        ''' <summary>
        ''' Return the UserName for the received ID.
        ''' </summary>
        ''' <param name="id">Identifier of the user that want to get the UserName.</param>
        ''' <returns>UserName</returns>
        ''' <remarks></remarks>
        Private Function GetUserName(ByVal id As Guid) As String
            ' The dictionary is loaded on first use and kept. A Nothing result is retried later,
            ' and ids not found give an empty string.
            Dim returnValue As String = String.Empty
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                _users = loginService.GetUserNames()
            End If
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                returnValue = _users(id)
            End If
            Return returnValue
        End Function

#End Region

#Region " Methods "

        ''' <summary>
        ''' Convert the <see cref="cUPCRebateRateModel">business object</see> on a <see cref="UPCRebateRateModel">service object</see>
        ''' </summary>
        ''' <param name="service">service whit the translators implemented</param>
        ''' <param name="value"><see cref="cUPCRebateRateModel">business object</see> to be converted</param>
        ''' <returns>Converted client entity to service entity</returns>
        ''' <remarks></remarks>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cUPCRebateRateModel) As UPCRebateRateModel
            Dim returnValue As New UPCRebateRateModel
            returnValue.isNew = value.isNew
            returnValue.isChanged = value.isChanged

            returnValue.ID = value.ID
            returnValue.DP_ID = value.DP_ID
            returnValue.RebateRt = value.RebateRt
            ' Audit stamps are set only here. A new row takes the current stfp and UTC now as its
            ' insert stamp. An existing row keeps the insert stamp it was loaded with.
            If value.isNew Then
                returnValue.InsertStfpID = GetStfpID()
            Else
                returnValue.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                returnValue.InsertDt = DateTime.UtcNow
            Else
                returnValue.InsertDt = value.InsertDt
            End If
            ' New rows also count as modified, so on insert the modify stamp equals the insert
            ' stamp. Unchanged rows keep their stored modify stamp. Both flags are Boolean, so Or
            ' gives the same result as OrElse.
            If value.isChanged Or value.isNew Then
                returnValue.ModifyStfpID = GetStfpID()
            Else
                returnValue.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                returnValue.ModifyDt = DateTime.UtcNow
            Else
                returnValue.ModifyDt = value.ModifyDt
            End If
            Return returnValue

        End Function

        ''' <summary>
        ''' Convert the <see cref="UPCRebateRateModel">service object</see> on a <see cref="cUPCRebateRateModel">business object</see> 
        ''' </summary>
        ''' <param name="service">Service whit the translators implemented</param>
        ''' <param name="value"><see cref="UPCRebateRateModel">service object</see> to be converted</param>
        ''' <returns>Converted service object to business entity</returns>
        ''' <remarks></remarks>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As UPCRebateRateModel) As cUPCRebateRateModel
            ' The stored stamps are recorded in OriginalValues. The derived display fields are
            ' not, so they never count as edits.
            Dim returnValue As New cUPCRebateRateModel

            returnValue.OriginalValues.Clear()
            returnValue.ID = value.ID
            returnValue.OriginalValues.Add("ID", value.ID)
            returnValue.DP_ID = value.DP_ID
            returnValue.OriginalValues.Add("DP_ID", value.DP_ID)
            returnValue.RebateRt = value.RebateRt
            returnValue.OriginalValues.Add("RebateRt", value.RebateRt)
            returnValue.InsertStfpID = value.InsertStfpID
            returnValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            returnValue.InsertDt = value.InsertDt
            returnValue.OriginalValues.Add("InsertDt", value.InsertDt)
            ' Display copy only. The stored InsertDt stays as the service sent it.
            returnValue.LocalInsertDt = value.InsertDt.ToLocalTime
            returnValue.ModifyStfpID = value.ModifyStfpID
            returnValue.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Cache miss: the first call may query LoginService for every user name. An unknown id
            ' shows as an empty name.
            returnValue.ModifiedUserName = GetUserName(value.ModifyStfpID)
            returnValue.ModifyDt = value.ModifyDt
            returnValue.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' In a custom format "/" prints the current culture's date separator. ModifiedDate
            ' uses the stored value, LocalModifiedDate the local one, so near midnight they can
            ' show different days.
            returnValue.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            returnValue.LocalModifiedDt = value.ModifyDt.ToLocalTime
            returnValue.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
            Return returnValue

        End Function

#End Region

    End Class
End Namespace
