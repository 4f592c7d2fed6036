Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace BusinessEntities

    ''' <summary>
    ''' A food rule: limits on the nutritional equivalents of its products (cFoodRuleProd) for its
    ''' participant profiles (cFoodRulePartProfile), over a date range. Each child type has a live
    ''' list and a deleted list; both children point back through FDR_ID.
    ''' </summary>
    <Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
    Public Class cFoodRule : Inherits cWICBusinessObject

#Region " Properties "

        Public Overridable Property ID() As Guid

        Public Overridable Property Name() As String

        Public Overridable Property MaxConstraintNr() As Decimal

        Public Overridable Property Partial2ConstraintNr() As Decimal

        Public Overridable Property Partial1ConstraintNr() As Decimal

        ''' <summary>
        ''' As in the other dated entities: EffectiveDt is the local value the user sees,
        ''' EffectiveDtAsSaved the value as the service sent it, EffectiveDtDate its calendar date.
        ''' </summary>
        Public Overridable Property EffectiveDt() As DateTimeOffset

        Public Overridable Property EffectiveDtAsSaved() As DateTimeOffset

        Public Overridable Property EffectiveDtDate() As Date

        Public Overridable Property EndDt() As DateTimeOffset

        Public Overridable Property EndDtAsSaved() As DateTimeOffset

        Public Overridable Property EndDtDate() As Date

        Public Overridable Property InsertStfpID() As Guid

        Public Overridable Property InsertDt() As Date

        Public Overridable Property ModifyStfpID() As Guid

        Public Overridable Property ModifyDt() As Date

        ''' <summary>
        ''' None of the four lists may be set to Nothing: the methods below read them without a
        ''' check.
        ''' </summary>
        Public Overridable Property cFoodRulePartProfileList() As ClientList(Of cFoodRulePartProfile) = New ClientList(Of cFoodRulePartProfile)

        Public Overridable Property cFoodRulePartProfileDeletedList() As ClientList(Of cFoodRulePartProfile) = New ClientList(Of cFoodRulePartProfile)

        Public Overridable Property cFoodRuleProdList() As ClientList(Of cFoodRuleProd) = New ClientList(Of cFoodRuleProd)

        Public Overridable Property cFoodRuleProdDeletedList() As ClientList(Of cFoodRuleProd) = New ClientList(Of cFoodRuleProd)

#End Region

#Region " Methods "

        ''' <summary>
        ''' True when the rule or any live child is new or changed, or when a deleted list holds
        ''' anything. Each child scan stops at the first hit.
        ''' </summary>
        Public Overridable Function CheckIfSaveNeeded() As Boolean
            Dim isSaveNeeded As Boolean = (MyBase.isNew OrElse MyBase.isChanged)

            If Not isSaveNeeded Then
                For Each partProf As cFoodRulePartProfile In _cFoodRulePartProfileList
                    isSaveNeeded = partProf.CheckIfSaveNeeded()
                    If isSaveNeeded Then Exit For
                Next
            End If
            isSaveNeeded = isSaveNeeded OrElse _cFoodRulePartProfileDeletedList.Count > 0
            If Not isSaveNeeded Then
                For Each prod As cFoodRuleProd In _cFoodRuleProdList
                    isSaveNeeded = prod.CheckIfSaveNeeded()
                    If isSaveNeeded Then Exit For
                Next
            End If
            isSaveNeeded = isSaveNeeded OrElse _cFoodRuleProdDeletedList.Count > 0
            Return isSaveNeeded
        End Function

        ''' <summary>
        ''' Removes and disposes unchanged live children and deleted children still flagged isNew.
        ''' Returns True only when the rule itself is unchanged and all four lists end up empty.
        ''' </summary>
        Public Overridable Function RemoveUnchanged() As Boolean
            Dim isTotallyUnchanged As Boolean = Not (MyBase.isNew OrElse MyBase.isChanged)
            Dim index As Integer = 0
            ' The index advances only past kept children, because RemoveAt shifts the next child
            ' into the current slot.
            While index <= _cFoodRulePartProfileList.Count - 1
                If _cFoodRulePartProfileList(index).RemoveUnchanged() Then
                    Dim removedObject As cFoodRulePartProfile = _cFoodRulePartProfileList(index)
                    _cFoodRulePartProfileList.RemoveAt(index)
                    removedObject.Dispose()
                Else
                    index += 1
                    isTotallyUnchanged = False
                End If
            End While

            index = 0
            While index <= _cFoodRulePartProfileDeletedList.Count - 1
                If _cFoodRulePartProfileDeletedList(index).isNew Then
                    Dim removedObject As cFoodRulePartProfile = _cFoodRulePartProfileDeletedList(index)
                    _cFoodRulePartProfileDeletedList.RemoveAt(index)
                    removedObject.Dispose()
                Else
                    index += 1
                    isTotallyUnchanged = False
                End If
            End While

            index = 0
            While index <= _cFoodRuleProdList.Count - 1
                If _cFoodRuleProdList(index).RemoveUnchanged() Then
                    Dim removedObject As cFoodRuleProd = _cFoodRuleProdList(index)
                    _cFoodRuleProdList.RemoveAt(index)
                    removedObject.Dispose()
                Else
                    index += 1
                    isTotallyUnchanged = False
                End If
            End While

            index = 0
            While index <= _cFoodRuleProdDeletedList.Count - 1
                If _cFoodRuleProdDeletedList(index).isNew Then
                    Dim removedObject As cFoodRuleProd = _cFoodRuleProdDeletedList(index)
                    _cFoodRuleProdDeletedList.RemoveAt(index)
                    removedObject.Dispose()
                Else
                    index += 1
                    isTotallyUnchanged = False
                End If
            End While
            Return isTotallyUnchanged
        End Function

        ''' <summary>
        ''' Copies every field, ID included, and each live child through its CloneMe. The deleted
        ''' lists are not copied.
        ''' </summary>
        Public Overridable Function CloneMe() As cFoodRule

            Dim objClone As New cFoodRule

            With objClone
                .ID = Me._ID
                .Name = Me._Name
                .MaxConstraintNr = Me._MaxConstraintNr
                .Partial2ConstraintNr = Me._Partial2ConstraintNr
                .Partial1ConstraintNr = Me._Partial1ConstraintNr
                .EffectiveDt = Me._EffectiveDt
                .EffectiveDtAsSaved = Me._EffectiveDtAsSaved
                .EffectiveDtDate = Me._EffectiveDtDate
                .EndDt = Me._EndDt
                .EndDtAsSaved = Me._EndDtAsSaved
                .EndDtDate = Me._EndDtDate
                .InsertStfpID = Me._InsertStfpID
                .InsertDt = Me._InsertDt
                .ModifyStfpID = Me._ModifyStfpID
                .ModifyDt = Me._ModifyDt
            End With

            For Each partProf As cFoodRulePartProfile In Me._cFoodRulePartProfileList
                objClone.cFoodRulePartProfileList.Add(partProf.CloneMe())
            Next

            For Each prod As cFoodRuleProd In Me._cFoodRuleProdList
                objClone.cFoodRuleProdList.Add(prod.CloneMe())
            Next

            Return objClone

        End Function

#End Region

    End Class

End Namespace
