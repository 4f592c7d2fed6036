' Bundles service messages with three kinds of entity lists (food rules, participant profiles and
' product categories), each paired with a deleted list, so that a whole set can be passed as one
' object. Every list starts empty rather than Nothing, but the setters accept any replacement.
' CheckIfSaveNeeded scans the lists in a fixed order and stops at the first reason to save.
' RemoveUnchanged prunes entities that need no save and reports whether anything is left. The
' message list plays no part in either method.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace BusinessEntities


    ''' <summary>
    ''' Food rules dataset entity allows passing of business information as a set
    ''' </summary>
    Public Class cFoodRulesDatasetEntity

#Region " Private Class Members "

        Private _cServiceMessages As New ClientList(Of String)
        Private _cFoodRuleList As New ClientList(Of cFoodRule)
        ''' <summary>
        ''' Items in the three deleted lists are judged only by count in CheckIfSaveNeeded and only
        ''' by isNew in RemoveUnchanged, never by their own save check.
        ''' </summary>
        Private _cFoodRuleDeletedList As New ClientList(Of cFoodRule)
        Private _cParticipantProfileList As New ClientList(Of cParticipantProfile)
        Private _cParticipantProfileDeletedList As New ClientList(Of cParticipantProfile)
        Private _cProductCategoryList As New ClientList(Of cProductCategory)
        Private _cProductCategoryDeletedList As New ClientList(Of cProductCategory)

#End Region

#Region " Properties "
    
        Public Overridable Property cServiceMessages() As ClientList(Of String)
            Get
                Return _cServiceMessages
            End Get
            Set(ByVal value As ClientList(Of String))
                _cServiceMessages = value
            End Set
        End Property
        Public Overridable Property cFoodRuleList() As ClientList(Of cFoodRule)
            Get
                Return _cFoodRuleList
            End Get
            Set(ByVal value As ClientList(Of cFoodRule))
                _cFoodRuleList = value
            End Set
        End Property
        Public Overridable Property cFoodRuleDeletedList() As ClientList(Of cFoodRule)
            Get
                Return _cFoodRuleDeletedList
            End Get
            Set(ByVal value As ClientList(Of cFoodRule))
                _cFoodRuleDeletedList = value
            End Set
        End Property
        Public Overridable Property cParticipantProfileList() As ClientList(Of cParticipantProfile)
            Get
                Return _cParticipantProfileList
            End Get
            Set(ByVal value As ClientList(Of cParticipantProfile))
                _cParticipantProfileList = value
            End Set
        End Property
        Public Overridable Property cParticipantProfileDeletedList() As ClientList(Of cParticipantProfile)
            Get
                Return _cParticipantProfileDeletedList
            End Get
            Set(ByVal value As ClientList(Of cParticipantProfile))
                _cParticipantProfileDeletedList = value
            End Set
        End Property
        Public Overridable Property cProductCategoryList() As ClientList(Of cProductCategory)
            Get
                Return _cProductCategoryList
            End Get
            Set(ByVal value As ClientList(Of cProductCategory))
                _cProductCategoryList = value
            End Set
        End Property
        Public Overridable Property cProductCategoryDeletedList() As ClientList(Of cProductCategory)
            Get
                Return _cProductCategoryDeletedList
            End Get
            Set(ByVal value As ClientList(Of cProductCategory))
                _cProductCategoryDeletedList = value
            End Set
        End Property
    
    
#End Region

#Region " Methods "
        Public Overridable Function CheckIfSaveNeeded() As Boolean
            ' The checks run food rules first, then participant profiles, then product categories,
            ' and each later block is skipped once a save is known to be needed. Example: if the
            ' second food rule reports a save, the loop exits there and no profile or category is
            ' asked. With all six lists empty the result is False.
            Dim blnSaveNeeded As Boolean = False
            If Not blnSaveNeeded Then
                For Each objEntity As cFoodRule In _cFoodRuleList
                    blnSaveNeeded = objEntity.CheckIfSaveNeeded
                    If blnSaveNeeded Then Exit For
                Next
            End If
            ' A non-empty deleted list forces True, whatever its items contain.
            blnSaveNeeded = blnSaveNeeded OrElse _cFoodRuleDeletedList.Count > 0
            If Not blnSaveNeeded Then
                For Each objEntity As cParticipantProfile In _cParticipantProfileList
                    blnSaveNeeded = objEntity.CheckIfSaveNeeded
                    If blnSaveNeeded Then Exit For
                Next
            End If
            blnSaveNeeded = blnSaveNeeded OrElse _cParticipantProfileDeletedList.Count > 0
            If Not blnSaveNeeded Then
                For Each objEntity As cProductCategory In _cProductCategoryList
                    blnSaveNeeded = objEntity.CheckIfSaveNeeded
                    If blnSaveNeeded Then Exit For
                Next
            End If
            blnSaveNeeded = blnSaveNeeded OrElse _cProductCategoryDeletedList.Count > 0
            Return blnSaveNeeded
        End Function

        Public Overridable Function RemoveUnchanged() As Boolean
            ' Stays True only if every list ends up empty. Any entity kept in any list sets it to
            ' False.
            Dim blnHasNoEntities As Boolean = True

            Dim i As Integer = 0
            ' The index advances only when an item is kept, because RemoveAt shifts the later
            ' items down one place. Example: [unchanged, changed, unchanged] removes index 0,
            ' keeps the changed item now at 0, then removes the last item, leaving one.
            While i <= _cFoodRuleList.Count - 1
                If _cFoodRuleList(i).RemoveUnchanged() Then
                    Dim tempEntity As cFoodRule = _cFoodRuleList(i)
                    ' The entity is taken out of the list before Dispose, so the list never holds
                    ' a disposed entity. The local reference keeps it reachable for that call.
                    _cFoodRuleList.RemoveAt(i)
                    tempEntity.Dispose()
                Else
                    i += 1
                    blnHasNoEntities = False
                End If
            End While

            i = 0
            While i <= _cFoodRuleDeletedList.Count - 1
                ' Deleted entries are pruned by isNew alone: new ones are dropped and disposed,
                ' and any other entry stays and makes the result False.
                If _cFoodRuleDeletedList(i).isNew Then
                    Dim tempEntity As cFoodRule = _cFoodRuleDeletedList(i)
                    _cFoodRuleDeletedList.RemoveAt(i)
                    tempEntity.Dispose()
                Else
                    i += 1
                    blnHasNoEntities = False
                End If
            End While

            Dim j As Integer = 0
            While j <= _cParticipantProfileList.Count - 1
                ' Participant profiles and then product categories are pruned by the same
                ' remove-or-advance loop, each live list followed by its deleted list.
                If _cParticipantProfileList(j).RemoveUnchanged() Then
                    Dim tempEntity As cParticipantProfile = _cParticipantProfileList(j)
                    _cParticipantProfileList.RemoveAt(j)
                    tempEntity.Dispose()
                Else
                    j += 1
                    blnHasNoEntities = False
                End If
            End While

            j = 0
            While j <= _cParticipantProfileDeletedList.Count - 1
                If _cParticipantProfileDeletedList(j).isNew Then
                    Dim tempEntity As cParticipantProfile = _cParticipantProfileDeletedList(j)
                    _cParticipantProfileDeletedList.RemoveAt(j)
                    tempEntity.Dispose()
                Else
                    j += 1
                    blnHasNoEntities = False
                End If
            End While

            Dim k As Integer = 0
            While k <= _cProductCategoryList.Count - 1
                If _cProductCategoryList(k).RemoveUnchanged() Then
                    Dim tempEntity As cProductCategory = _cProductCategoryList(k)
                    _cProductCategoryList.RemoveAt(k)
                    tempEntity.Dispose()
                Else
                    k += 1
                    blnHasNoEntities = False
                End If
            End While

            k = 0
            While k <= _cProductCategoryDeletedList.Count - 1
                If _cProductCategoryDeletedList(k).isNew Then
                    Dim tempEntity As cProductCategory = _cProductCategoryDeletedList(k)
                    _cProductCategoryDeletedList.RemoveAt(k)
                    tempEntity.Dispose()
                Else
                    k += 1
                    blnHasNoEntities = False
                End If
            End While

            ' True means nothing is left in any list. The lists have already been pruned either
            ' way.
            Return blnHasNoEntities
    
        End Function
#End Region

    End Class

End Namespace
