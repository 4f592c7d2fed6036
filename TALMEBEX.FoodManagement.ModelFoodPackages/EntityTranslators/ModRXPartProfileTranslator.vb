' Converts between cModRxPartProfile business entities and ModRXPartProfile service objects by
' overriding the two translation hooks of EntityMapperTranslator. BusinessToService copies the
' fields outward and stamps InsertStfpID and the current UTC time only on a new record.
' ServiceToBusiness copies them back, logs each value in OriginalValues and adds a local-time
' insert date. The stamped id comes from the constructor or the StfpID property, and the login
' service is asked only when that id is empty.
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.FoodManagement.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services

Namespace EntityTranslators
    Public Class ModRXPartProfileTranslator
        Inherits EntityMapperTranslator(Of cModRxPartProfile, ModRXPartProfile)
#Region "Class Data"
        ''' <summary>
        ''' Id stamped as InsertStfpID on new records; Guid.Empty, the value left by the
        ''' parameterless constructor, makes GetStfpID ask the login service instead.
        ''' </summary>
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
        Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub
        Private Function GetStfpID() As Guid
            Dim sid As Guid = Guid.Empty
            ' For a Guid, Nothing equals Guid.Empty, so only an empty id reaches the service; the
            ' result is not stored back in _stfpId, so each call creates a new LoginService.
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim svc As ILoginService = New LoginService()
                sid = svc.GetStfpID()
            Else
                sid = _stfpId
            End If
            Return sid
        End Function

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

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cModRxPartProfile) As ModRXPartProfile
            Dim svcObj As New ModRXPartProfile
            svcObj.isNew = value.isNew
            svcObj.isChanged = value.isChanged
            svcObj.ID = value.ID
            svcObj.MRx_ID = value.MRx_ID
            svcObj.PPro_ID = value.PPro_ID
            svcObj.DefaultModelIn = value.DefaultModelIn

            ' An existing record passes its stored InsertStfpID and InsertDt through unchanged, so
            ' saving it again keeps the original insert stamp.
            If value.isNew Then
                svcObj.InsertStfpID = Me.GetStfpID
            Else
                svcObj.InsertStfpID = value.InsertStfpID
            End If

            If value.isNew Then
                svcObj.InsertDt = DateTime.UtcNow
            Else
                svcObj.InsertDt = value.InsertDt
            End If

            Return svcObj
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
                                                             ByVal value As ModRXPartProfile) As cModRxPartProfile

            Dim busObj As New cModRxPartProfile
            ' Cleared first so it holds only the values added below, each under its property name;
            ' isNew and isChanged are not set here and keep the defaults of a new
            ' cModRxPartProfile.
            busObj.OriginalValues.Clear()

            busObj.ID = value.ID
            busObj.OriginalValues.Add("ID", value.ID)
            busObj.MRx_ID = value.MRx_ID
            busObj.OriginalValues.Add("MRx_ID", value.MRx_ID)
            busObj.PPro_ID = value.PPro_ID
            busObj.OriginalValues.Add("PPro_ID", value.PPro_ID)
            busObj.DefaultModelIn = value.DefaultModelIn
            busObj.OriginalValues.Add("DefaultModelIn", value.DefaultModelIn)
            busObj.InsertStfpID = value.InsertStfpID
            busObj.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            busObj.InsertDt = value.InsertDt
            busObj.OriginalValues.Add("InsertDt", value.InsertDt)
            ' ToLocalTime treats the stored value as UTC, so 14:00 becomes 09:00 on a machine at
            ' UTC-5; this local copy is not added to OriginalValues.
            busObj.LocalInsertDt = value.InsertDt.ToLocalTime

            Return busObj
        End Function
    End Class
End Namespace
