' Holds one rebate rate record as a serializable business entity built on cWICBusinessObject, with
' an identifier, a DP_ID link, an optional rate and insert and modify staff IDs and dates. Each
' property reads or writes its backing field without checks. The base class supplies the isNew and
' isChanged flags that the two save helpers read. CloneMe copies the declared fields into a fresh
' instance.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Namespace BusinessEntities
''' <summary>
''' Business entity for a UPC rebate rate in the model.
''' </summary>
<Serializable()>
<HasSelfValidation()>
Public Class cUPCRebateRateModel
    Inherits cWICBusinessObject
#Region " Properties "

    Private _ID As Guid
    Private _DP_ID As Guid
    ''' <summary>
    ''' Nullable, so a record can carry no rate at all. A Nothing value passes through the property
    ''' and CloneMe unchanged.
    ''' </summary>
    Private _RebateRt As Nullable(Of Decimal)
    ''' <summary>
    ''' The insert and modify staff IDs and dates change only through their properties, and nothing
    ''' in this class fills them in.
    ''' </summary>
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _ModifyStfpID As Guid
    Private _ModifyDt As DateTime

#End Region
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property
    Public Overridable Property DP_ID() As Guid
        Get
            Return _DP_ID
        End Get
        Set(ByVal value As Guid)
            _DP_ID = value
        End Set
    End Property
    Public Overridable Property RebateRt() As Nullable(Of Decimal)
        Get
            Return _RebateRt
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _RebateRt = value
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

    ''' <summary>
    ''' Returns True when the base object reports itself new or changed. For example, isNew False
    ''' and isChanged True gives True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function
    ''' <summary>
    ''' Always the exact negation of CheckIfSaveNeeded, so it returns True only when the record is
    ''' neither new nor changed.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Duplicate Clone instead use web service to get Class instance
    ''' </summary>
    ''' <returns>Soure Class Values copied into new Class, shallow processed so not for list updates </returns>
    ''' <remarks>CloneMe remains as additional way to copy entity classes </remarks>
    Public Overridable Function CloneMe() As cUPCRebateRateModel
        ' Copies only the seven fields declared in this class. Any state kept by
        ' cWICBusinessObject, including its new and changed flags, is whatever a new instance
        ' starts with. All copied fields are value types, so the clone shares no field data with
        ' the source.
        Dim target As New cUPCRebateRateModel

        target.ID = _ID
        target.DP_ID = _DP_ID
        target.RebateRt = _RebateRt
        target.InsertStfpID = _InsertStfpID
        target.InsertDt = _InsertDt
        target.ModifyStfpID = _ModifyStfpID
        target.ModifyDt = _ModifyDt

        Return target
    End Function
End Class
End Namespace
