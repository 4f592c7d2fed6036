' Converts a model Rx between cModelRx and BusinessObjects.ModelRx, including its nested
' participant-profile and product-container lists. BusinessToService copies the check counts and
' sequence fields and stamps audit fields from the isNew and isChanged flags. It then hands each
' nested list and its deleted list to the translator service, and the container element types
' match those ModProdContainerTranslator handles. ServiceToBusiness shows the effective and end
' dates in local time while keeping the stored values in AsSaved fields, which lets
' BusinessToService send an unedited date back exactly as it was stored. The Stfp id and user-name
' lookups follow the same preset-or-LoginService pattern.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.Services.FoodManagement

Namespace EntityTranslators
    Public Class ModelRxTranslator
        Inherits EntityMapperTranslator(Of cModelRx, TALMEBEX.Services.FoodManagement.BusinessObjects.ModelRx)

#Region "Properties"

        ''' <summary>
        ''' Stfp id used for audit stamping. While it holds Guid.Empty, GetStfpID asks the
        ''' LoginService on every call instead.
        ''' </summary>
        Dim _stfpId As Guid
        ''' <summary>
        ''' Map from Stfp id to user name, loaded on the first lookup when Nothing and then reused.
        ''' </summary>
        Dim _users As Dictionary(Of Guid, String)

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
        ''' Returns the preset id or, when it is unset, the id from a newly created LoginService.
        ''' The fetched id is not stored back, so a new row triggers two service calls.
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
        ''' Returns an empty string for an unknown id or when no map could be loaded. If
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
        ''' Identity, check-count and sequence fields are copied directly, while the audit fields
        ''' and dates are decided below.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cModelRx) As BusinessObjects.ModelRx

            Dim obj As New BusinessObjects.ModelRx With {.isNew = value.isNew, _
                                                         .isChanged = value.isChanged, _
                                                         .ID = value.ID, _
                                                         .Name = value.Name, _
                                                         .FullChecksNr = value.FullChecksNr, _
                                                         .Partial2ChecksNr = value.Partial2ChecksNr, _
                                                         .Partial1ChecksNr = value.Partial1ChecksNr, _
                                                         .DisplaySeqNr = value.DisplaySeqNr}

            ' Insert fields are stamped only for new rows, and an existing row keeps its stored
            ' insert audit values.
            If value.isNew Then
                obj.InsertStfpID = GetStfpID()
            Else
                obj.InsertStfpID = value.InsertStfpID
            End If

            If value.isNew Then
                obj.InsertDt = Date.UtcNow
            Else
                obj.InsertDt = value.InsertDt
            End If

            ' Or evaluates both flags, and a row that is new or changed gets the current Stfp id
            ' as its modifier.
            If value.isChanged Or value.isNew Then
                obj.ModifyStfpID = GetStfpID()
            Else
                obj.ModifyStfpID = value.ModifyStfpID
            End If

            If value.isChanged Or value.isNew Then
                ' This UtcNow is read separately from the one for InsertDt, so on a new row the
                ' two times can differ slightly.
                obj.ModifyDt = Date.UtcNow
            Else
                obj.ModifyDt = value.ModifyDt
            End If

            obj.FullFormulaChecksNr = value.FullFormulaChecksNr
            obj.Partial2FormulaChecksNr = value.Partial2FormulaChecksNr
            obj.Partial1FormulaChecksNr = value.Partial1FormulaChecksNr
            ' If the stored value converted to local time still equals EffectiveDt, the date
            ' counts as unedited and the stored value is sent back untouched. Otherwise the edited
            ' EffectiveDt is sent as it stands, with no conversion. For example, a stored 05:00
            ' UTC read at UTC-5 shows as 00:00: left alone, 05:00 UTC is sent, and edited to
            ' 08:00, 08:00 is sent.
            If value.EffectiveDtAsSaved.ToLocalTime.Equals(value.EffectiveDt) Then
                obj.EffectiveDt = value.EffectiveDtAsSaved
            Else
                obj.EffectiveDt = value.EffectiveDt
            End If
            ' EndDt follows the same rule, checked against EndDtAsSaved.
            If value.EndDtAsSaved.ToLocalTime.Equals(value.EndDt) Then
                obj.EndDt = value.EndDtAsSaved
            Else
                obj.EndDt = value.EndDt
            End If
            ' Each nested list and its deleted list are converted to arrays and translated
            ' separately by the service, using whatever translator it holds for the
            ' ModRXPartProfile and ModProdContainer element types.
            obj.ModRXPartProfileList = service.Translate(Of BusinessObjects.ModRXPartProfile())(value.cModRXPartProfileList.ToArray)
            obj.ModRXPartProfileDeletedList = service.Translate(Of BusinessObjects.ModRXPartProfile())(value.cModRXPartProfileDeletedList.ToArray)
            obj.ModProdContainerList = service.Translate(Of BusinessObjects.ModProdContainer())(value.cModProdContainerList.ToArray)
            obj.ModProdContainerDeletedList = service.Translate(Of BusinessObjects.ModProdContainer())(value.cModProdContainerDeletedList.ToArray)

            Return obj

        End Function

        ''' <summary>
        ''' OriginalValues is cleared and then filled with each loaded field, giving the entity a
        ''' snapshot of its values as received.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As BusinessObjects.ModelRx) As cModelRx
            Dim obj As New cModelRx
            obj.OriginalValues.Clear()

            obj.ID = value.ID
            obj.OriginalValues.Add("ID", value.ID)

            obj.Name = value.Name
            obj.OriginalValues.Add("Name", value.Name)

            obj.FullChecksNr = value.FullChecksNr
            obj.OriginalValues.Add("FullChecksNr", value.FullChecksNr)

            obj.Partial2ChecksNr = value.Partial2ChecksNr
            obj.OriginalValues.Add("Partial2ChecksNr", value.Partial2ChecksNr)

            obj.Partial1ChecksNr = value.Partial1ChecksNr
            obj.OriginalValues.Add("Partial1ChecksNr", value.Partial1ChecksNr)

            obj.DisplaySeqNr = value.DisplaySeqNr
            obj.OriginalValues.Add("DisplaySeqNr", value.DisplaySeqNr)

            obj.InsertStfpID = value.InsertStfpID
            obj.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            obj.InsertDt = value.InsertDt
            obj.OriginalValues.Add("InsertDt", value.InsertDt)
            ' ToLocalTime treats a value whose Kind is Unspecified as UTC and leaves a Local value
            ' unchanged.
            obj.LocalInsertDt = value.InsertDt.ToLocalTime

            obj.ModifyStfpID = value.ModifyStfpID
            obj.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' This display name comes from the cached map and is not recorded in OriginalValues.
            obj.ModifiedUserName = GetUserName(value.ModifyStfpID)

            obj.ModifyDt = value.ModifyDt
            obj.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the stored value and LocalModifiedDate formats the local one,
            ' so near midnight they can name different days. For example, 02:00 UTC seen at UTC-5
            ' is 21:00 on the previous day.
            obj.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            obj.LocalModifiedDt = value.ModifyDt.ToLocalTime
            obj.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            obj.FullFormulaChecksNr = value.FullFormulaChecksNr
            obj.OriginalValues.Add("FullFormulaChecksNr", value.FullFormulaChecksNr)

            obj.Partial2FormulaChecksNr = value.Partial2FormulaChecksNr
            obj.OriginalValues.Add("Partial2FormulaChecksNr", value.Partial2FormulaChecksNr)

            obj.Partial1FormulaChecksNr = value.Partial1FormulaChecksNr
            obj.OriginalValues.Add("Partial1FormulaChecksNr", value.Partial1FormulaChecksNr)

            ' EffectiveDt holds the local time, and EffectiveDtAsSaved keeps the raw value for the
            ' comparison in BusinessToService. EffectiveDtDate takes the date of the raw value
            ' rather than the local one, so it can differ from the day EffectiveDt shows.
            obj.EffectiveDt = value.EffectiveDt.ToLocalTime
            obj.EffectiveDtAsSaved = value.EffectiveDt
            obj.EffectiveDtDate = value.EffectiveDt.Date
            ' Unlike InsertDt and ModifyDt, the value recorded here is the local-time one,
            ' matching what the EffectiveDt property holds.
            obj.OriginalValues.Add("EffectiveDt", obj.EffectiveDt)

            ' EndDt is split into local, as-saved and date values in the same way as EffectiveDt.
            obj.EndDt = value.EndDt.ToLocalTime
            obj.EndDtAsSaved = value.EndDt
            obj.EndDtDate = value.EndDt.Date
            obj.OriginalValues.Add("EndDt", obj.EndDt)

            ' Nested arrays come back through the service's translators and are wrapped in
            ' ClientList collections, with active and deleted lists kept apart as they were sent.
            Dim list As cModRxPartProfile() = service.Translate(Of cModRxPartProfile())(value.ModRXPartProfileList)
            obj.cModRXPartProfileList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cModRxPartProfile)(list)

            Dim deleted As cModRxPartProfile() = service.Translate(Of cModRxPartProfile())(value.ModRXPartProfileDeletedList)
            obj.cModRXPartProfileDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cModRxPartProfile)(deleted)

            Dim cont As cModProdContainer() = service.Translate(Of cModProdContainer())(value.ModProdContainerList)
            obj.cModProdContainerList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cModProdContainer)(cont)

            Dim contd As cModProdContainer() = service.Translate(Of cModProdContainer())(value.ModProdContainerDeletedList)
            obj.cModProdContainerDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cModProdContainer)(contd)


            Return obj
        End Function

    End Class

End Namespace
