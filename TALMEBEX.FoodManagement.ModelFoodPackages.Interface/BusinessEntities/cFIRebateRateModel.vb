' Holds one FI rebate rate row for a product container: its ID, owning container, an optional
' rate, and insert and modify stamps. The isNew and isChanged flags inherited from
' cWICBusinessObject drive both save checks, so CheckIfSaveNeeded and RemoveUnchanged always
' return opposite answers. CloneMe builds a separate instance with the same values.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Namespace BusinessEntities
''' <summary>
''' Business entity for an FI rebate rate of a product container in the model.
''' </summary>
<Serializable()>
<HasSelfValidation()>
Public Class cFIRebateRateModel
    Inherits cWICBusinessObject
#Region " Properties "

    Private _ID As Guid
    ''' <summary>
    ''' The owning product container's ID; nothing here checks that it is set.
    ''' </summary>
    Private _PCon_ID As Guid
    ''' <summary>
    ''' Nothing means no rate is set, which differs from a rate of zero.
    ''' </summary>
    Private _RebateRt As Nullable(Of Decimal)
    ''' <summary>
    ''' FIRebateRateModelTranslator overwrites these with the current user and UTC now for new rows
    ''' and keeps them for existing rows.
    ''' </summary>
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    ''' <summary>
    ''' The translator restamps these for new or changed rows, so values set here survive only for
    ''' unchanged rows.
    ''' </summary>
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
    Public Overridable Property PCon_ID() As Guid
        Get
            Return _PCon_ID
        End Get
        Set(ByVal value As Guid)
            _PCon_ID = value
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
    ''' There are no child lists, so only this record's own flags count.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function
    ''' <summary>
    ''' Exact negation of CheckIfSaveNeeded.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Copies all seven fields, ID included, into a new instance.
    ''' </summary>
    Public Overridable Function CloneMe() As cFIRebateRateModel
        Dim target As New cFIRebateRateModel

        ' Because ID is copied, the clone refers to the same stored row rather than a new one.
        target.ID = _ID
        target.PCon_ID = _PCon_ID
        ' A Nothing rate stays Nothing in the clone rather than becoming zero.
        target.RebateRt = _RebateRt
        target.InsertStfpID = _InsertStfpID
        target.InsertDt = _InsertDt
        target.ModifyStfpID = _ModifyStfpID
        target.ModifyDt = _ModifyDt

        Return target
    End Function
End Class
End Namespace
