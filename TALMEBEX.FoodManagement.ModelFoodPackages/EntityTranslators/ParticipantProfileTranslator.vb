' Converts between cParticipantProfile business entities and ParticipantProfile service objects by
' overriding the translation hooks of EntityMapperTranslator. BusinessToService copies the profile
' fields. It stamps ModifyStfpID and ModifyDt when the record is new or changed, and InsertStfpID
' and InsertDt only when it is new. ServiceToBusiness copies the fields back and logs each in
' OriginalValues. It also adds display values: the modifying user's name, looked up through a
' cached id-to-name dictionary, and local-time and text forms of the dates. Ids and names come
' from the constructor when given, otherwise from a LoginService created on demand.
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.FoodManagement.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services

Namespace EntityTranslators
    Public Class ParticipantProfileTranslator
        Inherits EntityMapperTranslator(Of cParticipantProfile, ParticipantProfile)
#Region "Class Data"
        ''' <summary>
        ''' Id stamped into ModifyStfpID and InsertStfpID; when it is Guid.Empty, GetStfpID fetches
        ''' the id from the login service on every call.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Id-to-name map for ModifiedUserName; it stays Nothing until GetUserName loads it, unless
        ''' the second constructor supplies it.
        ''' </summary>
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
            ' Nothing and Guid.Empty are the same Guid value here; the fetched id is not cached,
            ' so a new record triggers two service calls, one for the modify stamp and one for the
            ' insert stamp.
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
            ' The whole dictionary is fetched once and kept for every later translation by this
            ' instance; an id missing from it, or a Nothing result from the service, yields an
            ' empty name.
            If _users Is Nothing Then
                Dim svc As ILoginService = New LoginService()
                _users = svc.GetUserNames()
            End If
            If Not (_users Is Nothing) AndAlso _users.ContainsKey(id) Then
                result = _users(id)
            End If
            Return result
        End Function

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cParticipantProfile) As ParticipantProfile
            Dim svcObj As New ParticipantProfile
            svcObj.isNew = value.isNew
            svcObj.isChanged = value.isChanged
            svcObj.ID = value.ID
            svcObj.ParticipantTypeCd = value.ParticipantTypeCd
            svcObj.SpecialDietIn = value.SpecialDietIn
            svcObj.MultiplesIn = value.MultiplesIn
            svcObj.MinAgeMoNr = value.MinAgeMoNr
            svcObj.MaxAgeMoNr = value.MaxAgeMoNr
            svcObj.FoodPackageSwitchIn = value.FoodPackageSwitchIn
            svcObj.Status = value.Status

            ' Or evaluates both flags; a record that is new or changed gets fresh modify stamps,
            ' and an unchanged one keeps its stored ModifyStfpID and ModifyDt.
            If value.isChanged Or value.isNew Then
                svcObj.ModifyStfpID = Me.GetStfpID
            Else
                svcObj.ModifyStfpID = value.ModifyStfpID
            End If

            If value.isChanged Or value.isNew Then
                ' UtcNow is read separately here and for InsertDt, so the two stamps of a new
                ' record can differ by a few ticks.
                svcObj.ModifyDt = DateTime.UtcNow
            Else
                svcObj.ModifyDt = value.ModifyDt
            End If

            ' Insert stamps only ever change for new records: an edited existing record (isNew
            ' False, isChanged True) gets new modify values but keeps its original InsertStfpID
            ' and InsertDt.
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

            svcObj.BFLevelCd = value.BFLevelCd
            svcObj.CombineAverageIn = value.CombineAverageIn
            Return svcObj
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
                                                             ByVal value As ParticipantProfile) As cParticipantProfile

            Dim busObj As New cParticipantProfile
            ' Cleared so it lists only the values added below, keyed by property name; the
            ' display-only fields (user name, local dates and date strings) and the isNew and
            ' isChanged flags are not recorded.
            busObj.OriginalValues.Clear()

            busObj.ID = value.ID
            busObj.OriginalValues.Add("ID", value.ID)
            busObj.ParticipantTypeCd = value.ParticipantTypeCd
            busObj.OriginalValues.Add("ParticipantTypeCd", value.ParticipantTypeCd)
            busObj.SpecialDietIn = value.SpecialDietIn
            busObj.OriginalValues.Add("SpecialDietIn", value.SpecialDietIn)
            busObj.MultiplesIn = value.MultiplesIn
            busObj.OriginalValues.Add("MultiplesIn", value.MultiplesIn)
            busObj.MinAgeMoNr = value.MinAgeMoNr
            busObj.OriginalValues.Add("MinAgeMoNr", value.MinAgeMoNr)
            busObj.MaxAgeMoNr = value.MaxAgeMoNr
            busObj.OriginalValues.Add("MaxAgeMoNr", value.MaxAgeMoNr)
            busObj.FoodPackageSwitchIn = value.FoodPackageSwitchIn
            busObj.OriginalValues.Add("FoodPackageSwitchIn", value.FoodPackageSwitchIn)
            busObj.Status = value.Status
            busObj.OriginalValues.Add("Status", value.Status)
            busObj.ModifyStfpID = value.ModifyStfpID
            busObj.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' A modifier id absent from the user dictionary leaves ModifiedUserName as an empty
            ' string.
            busObj.ModifiedUserName = Me.GetUserName(value.ModifyStfpID)
            busObj.ModifyDt = value.ModifyDt
            busObj.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' Formats the stored UTC date while LocalModifiedDate formats the local one, so near
            ' midnight they differ: 01:30 UTC at UTC-5 is 20:30 the previous day.
            busObj.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            busObj.LocalModifiedDt = value.ModifyDt.ToLocalTime
            busObj.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
            busObj.InsertStfpID = value.InsertStfpID
            busObj.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            busObj.InsertDt = value.InsertDt
            busObj.OriginalValues.Add("InsertDt", value.InsertDt)
            busObj.LocalInsertDt = value.InsertDt.ToLocalTime
            busObj.BFLevelCd = value.BFLevelCd
            busObj.OriginalValues.Add("BFLevelCd", value.BFLevelCd)
            busObj.CombineAverageIn = value.CombineAverageIn
            busObj.OriginalValues.Add("CombineAverageIn", value.CombineAverageIn)
            Return busObj
        End Function
    End Class
End Namespace
