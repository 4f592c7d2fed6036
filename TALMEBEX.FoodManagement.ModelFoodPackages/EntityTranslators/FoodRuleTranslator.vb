' Converts one food rule between the client entity and the service object in both directions, each
' through an override called by the EntityMapperTranslator base. Saving copies the rule's own
' fields, fills the audit stamps from GetStfpID and passes its four nested lists back through the
' translator service; loading does the reverse and builds ClientList wrappers around the
' translated arrays. GetStfpID and GetUserName share the two fields, so one translator instance
' reuses a supplied staff ID and a name map loaded once. The constructor taking both values lets a
' caller skip the login service entirely.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.Services.FoodManagement

Namespace EntityTranslators
    ''' <summary>
    ''' Translates one food rule with its nested participant profile and product lists. On save it
    ''' stamps the audit fields; on load it records original values, resolves the modifying user's
    ''' name and adds local-time copies of the dates.
    ''' </summary>
    Public Class FoodRuleTranslator
        Inherits EntityMapperTranslator(Of cFoodRule, TALMEBEX.Services.FoodManagement.BusinessObjects.FoodRule)

#Region "Properties"

        ''' <summary>
        ''' Guid.Empty means unset, which sends every stamp lookup to the login service.
        ''' </summary>
        Dim _stfpId As Guid
        ''' <summary>
        ''' Nothing until the first GetUserName call or a caller supplies it; once filled it serves
        ''' every later load on this instance.
        ''' </summary>
        Dim _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Leaves both fields unset, so both lookups go to the login service.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' A Nothing map is still loaded on first use by GetUserName.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Setting this to Guid.Empty brings back the login service fallback for later saves.
        ''' </summary>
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
        ''' An unset StfpID falls back to the login service on each call.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim id As Guid = Guid.Empty
            If _stfpId.Equals(New Guid) OrElse _stfpId.Equals(Guid.Empty) Then
                ' A new service is created on each call, so a new row with no StfpID makes two
                ' lookups, one for its insert stamp and one for its modify stamp.
                Dim service As TALMEBEX.LoginController.Interface.Services.ILoginService = New TALMEBEX.LoginController.Services.LoginService
                id = service.GetStfpID
            Else
                id = _stfpId
            End If
            Return id
        End Function

        ''' <summary>
        ''' The name table is loaded on first use. An unknown id gives an empty string.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim userName As String = String.Empty
            If _users Is Nothing Then
                Dim service As TALMEBEX.LoginController.Interface.Services.ILoginService = New TALMEBEX.LoginController.Services.LoginService
                ' If this returns Nothing, _users stays Nothing and the next call asks the service
                ' again; the check below covers that case.
                _users = service.GetUserNames()
            End If
            If Not _users Is Nothing _
             AndAlso _users.ContainsKey(id) Then
                userName = _users(id)
            End If
            Return userName
        End Function

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cFoodRule) As BusinessObjects.FoodRule

            ' The flags are copied unchanged; the stamping below reads them from value, not from
            ' obj.
            Dim obj As New BusinessObjects.FoodRule With {.isNew = value.isNew, _
                                                          .isChanged = value.isChanged, _
                                                          .ID = value.ID, _
                                                          .Name = value.Name, _
                                                          .MaxConstraintNr = value.MaxConstraintNr, _
                                                          .Partial2ConstraintNr = value.Partial2ConstraintNr, _
                                                          .Partial1ConstraintNr = value.Partial1ConstraintNr}

            ' Insert stamps are set only for new rows; existing rows send back what they were
            ' loaded with.
            If value.isNew Then
                obj.InsertStfpID = GetStfpID()
                obj.InsertDt = Date.UtcNow
            Else
                obj.InsertStfpID = value.InsertStfpID
                obj.InsertDt = value.InsertDt
            End If

            ' New rows get modify stamps too; unchanged rows keep their loaded stamps.
            If value.isChanged Or value.isNew Then
                obj.ModifyStfpID = GetStfpID()
                obj.ModifyDt = Date.UtcNow
            Else
                obj.ModifyStfpID = value.ModifyStfpID
                obj.ModifyDt = value.ModifyDt
            End If

            ' An unedited date is sent back exactly as it was loaded, so the UTC-to-local round trip
            ' does not shift it.
            If value.EffectiveDtAsSaved.ToLocalTime.Equals(value.EffectiveDt) Then
                obj.EffectiveDt = value.EffectiveDtAsSaved
            Else
                obj.EffectiveDt = value.EffectiveDt
            End If
            If value.EndDtAsSaved.ToLocalTime.Equals(value.EndDt) Then
                obj.EndDt = value.EndDtAsSaved
            Else
                obj.EndDt = value.EndDt
            End If
            ' Deleted rows are translated as well, so removals reach the service with the rest of
            ' the rule. ToArray is called on all four client lists, so none of them may be
            ' Nothing.
            obj.FoodRulePartProfileList = service.Translate(Of BusinessObjects.FoodRulePartProfile())(value.cFoodRulePartProfileList.ToArray)
            obj.FoodRulePartProfileDeletedList = service.Translate(Of BusinessObjects.FoodRulePartProfile())(value.cFoodRulePartProfileDeletedList.ToArray)
            obj.FoodRuleProdList = service.Translate(Of BusinessObjects.FoodRuleProd())(value.cFoodRuleProdList.ToArray)
            obj.FoodRuleProdDeletedList = service.Translate(Of BusinessObjects.FoodRuleProd())(value.cFoodRuleProdDeletedList.ToArray)

            Return obj

        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As BusinessObjects.FoodRule) As cFoodRule
            Dim obj As New cFoodRule
            ' Cleared first so each key below is added once, for this load only.
            obj.OriginalValues.Clear()

            obj.ID = value.ID
            obj.OriginalValues.Add("ID", value.ID)

            obj.Name = value.Name
            obj.OriginalValues.Add("Name", value.Name)

            obj.MaxConstraintNr = value.MaxConstraintNr
            obj.OriginalValues.Add("MaxConstraintNr", value.MaxConstraintNr)

            obj.Partial2ConstraintNr = value.Partial2ConstraintNr
            obj.OriginalValues.Add("Partial2ConstraintNr", value.Partial2ConstraintNr)

            obj.Partial1ConstraintNr = value.Partial1ConstraintNr
            obj.OriginalValues.Add("Partial1ConstraintNr", value.Partial1ConstraintNr)

            obj.InsertStfpID = value.InsertStfpID
            obj.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            obj.InsertDt = value.InsertDt
            obj.OriginalValues.Add("InsertDt", value.InsertDt)
            obj.LocalInsertDt = value.InsertDt.ToLocalTime

            obj.ModifyStfpID = value.ModifyStfpID
            obj.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' An unknown modifier, or one missing from the name map, leaves the name empty.
            obj.ModifiedUserName = GetUserName(value.ModifyStfpID)

            obj.ModifyDt = value.ModifyDt
            obj.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' This uses the stored value's own calendar day, while LocalModifiedDate uses the
            ' local one. Example: 23:30 at offset +00:00 read at +02:00 shows day D here and day
            ' D+1 below.
            obj.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            obj.LocalModifiedDt = value.ModifyDt.ToLocalTime
            obj.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            ' Local value for editing, AsSaved for the comparison in BusinessToService, and the
            ' calendar date of the service value. The original is recorded in local form.
            obj.EffectiveDt = value.EffectiveDt.ToLocalTime
            obj.EffectiveDtAsSaved = value.EffectiveDt
            obj.EffectiveDtDate = value.EffectiveDt.Date
            ' The original is recorded in local form so it can be compared with the local value
            ' that is edited, not with the stored one.
            obj.OriginalValues.Add("EffectiveDt", obj.EffectiveDt)

            obj.EndDt = value.EndDt.ToLocalTime
            obj.EndDtAsSaved = value.EndDt
            obj.EndDtDate = value.EndDt.Date
            obj.OriginalValues.Add("EndDt", obj.EndDt)

            ' The service translates each service array back into client entities; the resulting
            ' arrays seed new ClientList instances, which replace any lists the new cFoodRule
            ' started with.
            Dim list As cFoodRulePartProfile() = service.Translate(Of cFoodRulePartProfile())(value.FoodRulePartProfileList)
            obj.cFoodRulePartProfileList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cFoodRulePartProfile)(list)

            Dim deleted As cFoodRulePartProfile() = service.Translate(Of cFoodRulePartProfile())(value.FoodRulePartProfileDeletedList)
            obj.cFoodRulePartProfileDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cFoodRulePartProfile)(deleted)

            Dim prods As cFoodRuleProd() = service.Translate(Of cFoodRuleProd())(value.FoodRuleProdList)
            obj.cFoodRuleProdList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cFoodRuleProd)(prods)

            ' Rows already marked deleted on the service side stay in the deleted list, so a later
            ' save sends them again through BusinessToService.
            Dim prodsd As cFoodRuleProd() = service.Translate(Of cFoodRuleProd())(value.FoodRuleProdDeletedList)
            obj.cFoodRuleProdDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cFoodRuleProd)(prodsd)

            Return obj
        End Function

    End Class

End Namespace
