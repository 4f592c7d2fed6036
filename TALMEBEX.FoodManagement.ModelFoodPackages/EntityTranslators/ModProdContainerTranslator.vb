' Converts a model product container between the client entity cModProdContainer and the service
' object BusinessObjects.ModProdContainer, in both directions. On the way out, BusinessToService
' copies the data fields and stamps the insert and modify audit fields according to the isNew and
' isChanged flags, taking the Stfp id from GetStfpID. On the way in, ServiceToBusiness copies each
' field, records it in OriginalValues, and derives local-time and display values, resolving the
' modifier's name through GetUserName. The _stfpId and _users fields can be supplied up front by
' the two-argument constructor; otherwise both come from a newly created LoginService when first
' needed.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.Services.FoodManagement

Namespace EntityTranslators
    Public Class ModProdContainerTranslator
        Inherits EntityMapperTranslator(Of cModProdContainer, TALMEBEX.Services.FoodManagement.BusinessObjects.ModProdContainer)

#Region "Properties"

        ''' <summary>
        ''' Stfp id used for audit stamping. While it holds Guid.Empty, GetStfpID asks the
        ''' LoginService on every call instead.
        ''' </summary>
        Dim _stfpId As Guid
        ''' <summary>
        ''' Map from Stfp id to user name. When it is Nothing, it is loaded on the first lookup and
        ''' reused for the rest of this translator's lifetime.
        ''' </summary>
        Dim _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Leaves both fields unset, so the Stfp id and user names are fetched from LoginService
        ''' when first needed.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        Public Overridable Property StfpID As Guid
            Get
                Return _stfpId
            End Get
            Set(value As Guid)
                _stfpId = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Returns _stfpId when it is set. A default-constructed Guid compares equal to Guid.Empty,
        ''' so both tests catch the same unset case. A fetched id is not stored back, so translating
        ''' a new row makes two service calls.
        ''' </summary>
        Private Function GetStfpID() As Guid

            Dim id As Guid = Guid.Empty

            If _stfpId.Equals(New Guid) OrElse _stfpId.Equals(Guid.Empty) Then

                Dim service As TALMEBEX.LoginController.Interface.Services.ILoginService = New TALMEBEX.LoginController.Services.LoginService
                id = service.GetStfpID

            Else

                id = _stfpId

            End If

            Return id

        End Function

        ''' <summary>
        ''' Returns an empty string when the id is not in the map or no map could be loaded. If
        ''' GetUserNames returns Nothing, the next call tries again.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String

            Dim userName As String = String.Empty

            If _users Is Nothing Then
                Dim service As TALMEBEX.LoginController.Interface.Services.ILoginService = New TALMEBEX.LoginController.Services.LoginService
                _users = service.GetUserNames()
            End If

            If Not _users Is Nothing _
             AndAlso _users.ContainsKey(id) Then

                userName = _users(id)

            End If

            Return userName

        End Function

        ''' <summary>
        ''' Identity and data fields are copied as they are. Each audit field is either freshly
        ''' stamped or copied, depending on the flags.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cModProdContainer) As BusinessObjects.ModProdContainer

            Dim obj As New BusinessObjects.ModProdContainer With {.isNew = value.isNew, _
                                                                  .isChanged = value.isChanged, _
                                                                  .ID = value.ID, _
                                                                  .MRx_ID = value.MRx_ID, _
                                                                  .PCon_ID = value.PCon_ID, _
                                                                  .OddEvenCd = value.OddEvenCd}

            ' Insert fields are stamped only for new rows. For example, with isNew False and
            ' isChanged True, the stored InsertStfpID and InsertDt are kept while both Modify
            ' fields are restamped.
            If value.isNew Then
                obj.InsertStfpID = GetStfpID()
            Else
                obj.InsertStfpID = value.InsertStfpID
            End If

            If value.isNew Then
                ' Date.UtcNow is read separately here and for ModifyDt, so on a new row the two
                ' times can differ slightly.
                obj.InsertDt = Date.UtcNow
            Else
                obj.InsertDt = value.InsertDt
            End If

            ' Or evaluates both flags, and any row that is new or changed gets the current Stfp id
            ' as its modifier.
            If value.isChanged Or value.isNew Then
                obj.ModifyStfpID = GetStfpID()
            Else
                obj.ModifyStfpID = value.ModifyStfpID
            End If

            If value.isChanged Or value.isNew Then
                obj.ModifyDt = Date.UtcNow
            Else
                obj.ModifyDt = value.ModifyDt
            End If

            obj.StartFINr = value.StartFINr
            obj.FullItemQt = value.FullItemQt
            obj.Partial2ItemQt = value.Partial2ItemQt
            obj.Partial1ItemQt = value.Partial1ItemQt

            Return obj

        End Function

        ''' <summary>
        ''' OriginalValues is cleared and then filled with each stored field under its property
        ''' name, so the entity starts with a snapshot of the values as received.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As BusinessObjects.ModProdContainer) As cModProdContainer
            Dim obj As New cModProdContainer
            obj.OriginalValues.Clear()

            obj.ID = value.ID
            obj.OriginalValues.Add("ID", value.ID)

            obj.MRx_ID = value.MRx_ID
            obj.OriginalValues.Add("MRx_ID", value.MRx_ID)

            obj.PCon_ID = value.PCon_ID
            obj.OriginalValues.Add("PCon_ID", value.PCon_ID)

            obj.OddEvenCd = value.OddEvenCd
            obj.OriginalValues.Add("OddEvenCd", value.OddEvenCd)

            obj.InsertStfpID = value.InsertStfpID
            obj.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            obj.InsertDt = value.InsertDt
            obj.OriginalValues.Add("InsertDt", value.InsertDt)
            ' ToLocalTime treats a value whose Kind is Unspecified as UTC and leaves a value whose
            ' Kind is Local unchanged.
            obj.LocalInsertDt = value.InsertDt.ToLocalTime

            obj.ModifyStfpID = value.ModifyStfpID
            obj.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' This display name is not recorded in OriginalValues.
            obj.ModifiedUserName = GetUserName(value.ModifyStfpID)

            obj.ModifyDt = value.ModifyDt
            obj.OriginalValues.Add("ModifyDt", value.ModifyDt)

            ' ModifiedDate formats the stored value while LocalModifiedDate formats the local one,
            ' so the two can show different days. For example, 02:00 UTC read at UTC-5 becomes
            ' 21:00 on the previous day.
            obj.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            obj.LocalModifiedDt = value.ModifyDt.ToLocalTime
            obj.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            obj.StartFINr = value.StartFINr
            obj.OriginalValues.Add("StartFINr", value.StartFINr)

            obj.FullItemQt = value.FullItemQt
            obj.OriginalValues.Add("FullItemQt", value.FullItemQt)

            obj.Partial2ItemQt = value.Partial2ItemQt
            obj.OriginalValues.Add("Partial2ItemQt", value.Partial2ItemQt)

            obj.Partial1ItemQt = value.Partial1ItemQt
            obj.OriginalValues.Add("Partial1ItemQt", value.Partial1ItemQt)

            Return obj
        End Function


    End Class

End Namespace
