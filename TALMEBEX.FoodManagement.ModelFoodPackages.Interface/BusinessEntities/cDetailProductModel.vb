Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Namespace BusinessEntities
''' <summary>
''' Business entity for a detail product (one UPC or PLU) of a product container, with its UPC
''' rebate rates in a live list and a deleted list.
''' </summary>
<Serializable()>
<HasSelfValidation()>
Public Class cDetailProductModel
    Inherits cWICBusinessObject
#Region " Properties "

    Private _ID As Guid
    Private _PCon_ID As Guid
    Private _UPCPLUCd As String
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _ModifyStfpID As Guid
    Private _ModifyDt As DateTime
    ''' <summary>
    ''' Must not be set to Nothing: CheckIfSaveNeeded, RemoveUnchanged and CloneMe read them
    ''' without a check.
    ''' </summary>
    Private _cUPCRebateRateModelList As New ClientList(Of cUPCRebateRateModel)
    Private _cUPCRebateRateModelDeletedList As New ClientList(Of cUPCRebateRateModel)

#End Region
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property
    Public Overridable Property PCon_ID() As Guid
        Get
            Return _PCon_ID
        End Get
        Set(ByVal value As Guid)
            _PCon_ID = value
        End Set
    End Property
    Public Overridable Property UPCPLUCd() As String
        Get
            Return _UPCPLUCd
        End Get
        Set(ByVal value As String)
            _UPCPLUCd = value
        End Set
    End Property
    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As Guid)
            _InsertStfpID = value
        End Set
    End Property
    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As DateTime)
            _InsertDt = value
        End Set
    End Property
    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As Guid)
            _ModifyStfpID = value
        End Set
    End Property
    Public Overridable Property ModifyDt() As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As DateTime)
            _ModifyDt = value
        End Set
    End Property
    Public Overridable Property cUPCRebateRateModelList() As ClientList(Of cUPCRebateRateModel)
        Get
            Return _cUPCRebateRateModelList
        End Get
        Set(ByVal value As ClientList(Of cUPCRebateRateModel))
            _cUPCRebateRateModelList = value
        End Set
    End Property
    Public Overridable Property cUPCRebateRateModelDeletedList() As ClientList(Of cUPCRebateRateModel)
        Get
            Return _cUPCRebateRateModelDeletedList
        End Get
        Set(ByVal value As ClientList(Of cUPCRebateRateModel))
            _cUPCRebateRateModelDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' True when this record or any UPC rate needs saving, or when the deleted list holds
    ''' anything. The loop stops at the first rate that needs saving.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        CheckIfSaveNeeded = isNew OrElse isChanged

        If Not CheckIfSaveNeeded Then
            For Each wicBusObject As cUPCRebateRateModel In _cUPCRebateRateModelList
                CheckIfSaveNeeded = wicBusObject.CheckIfSaveNeeded
                If CheckIfSaveNeeded Then Exit For
            Next
        End If

        CheckIfSaveNeeded = CheckIfSaveNeeded OrElse _cUPCRebateRateModelDeletedList.Count > 0

    End Function

    ''' <summary>
    ''' Removes and disposes unchanged rates and deleted rates still flagged isNew. Returns True
    ''' only when this record is neither new nor changed and both lists are now empty.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        RemoveUnchanged = Not isNew AndAlso Not isChanged

        Dim x As Integer = 0

        ' x advances only past kept items, because RemoveAt shifts the next item into slot x.
        While x <= _cUPCRebateRateModelList.Count - 1
            If _cUPCRebateRateModelList(x).RemoveUnchanged Then
                With _cUPCRebateRateModelList(x)
                    _cUPCRebateRateModelList.RemoveAt(x)
                    .Dispose()
                End With
            Else
                x += 1
                RemoveUnchanged = False
            End If
        End While

        x = 0

        While x <= _cUPCRebateRateModelDeletedList.Count - 1
            If _cUPCRebateRateModelDeletedList(x).isNew Then
                With _cUPCRebateRateModelDeletedList(x)
                    _cUPCRebateRateModelDeletedList.RemoveAt(x)
                    .Dispose()
                End With
            Else
                x += 1
                RemoveUnchanged = False
            End If
        End While

    End Function

    ''' <summary>
    ''' Copies every field, ID included, and each live UPC rate through its CloneMe. The deleted
    ''' list is not copied.
    ''' </summary>
    Public Overridable Function CloneMe() As cDetailProductModel
        Dim target As New cDetailProductModel

        target.ID = _ID
        target.PCon_ID = _PCon_ID
        target.UPCPLUCd = _UPCPLUCd
        target.InsertStfpID = _InsertStfpID
        target.InsertDt = _InsertDt
        target.ModifyStfpID = _ModifyStfpID
        target.ModifyDt = _ModifyDt

        For Each tmpcUPCRebateRateModel As cUPCRebateRateModel In _cUPCRebateRateModelList
            target.cUPCRebateRateModelList.Add(tmpcUPCRebateRateModel.CloneMe)
        Next

        Return target
    End Function
End Class
End Namespace
