Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Namespace BusinessEntities
''' <summary>
''' Business entity for a product category.
''' </summary>
<Serializable()>
<HasSelfValidation()>
Public Class cProductCategory
    Inherits cWICBusinessObject
#Region " Properties "

    Private _ID As Guid
    Private _FC_ID As Guid
    Private _Name As String
    ''' <summary>
    ''' Short holds -32768 to 32767; a larger number fails when converted into it.
    ''' </summary>
    Private _SubCategoryNr As Short
    ' M-104, Need to add data type byte to satisfy OBJ need to reduce space
    Private _CategoryNr As Byte

#End Region
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property
    Public Overridable Property FC_ID() As Guid
        Get
            Return _FC_ID
        End Get
        Set(ByVal value As Guid)
            _FC_ID = value
        End Set
    End Property
    Public Overridable Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Public Overridable Property SubCategoryNr() As Short
        Get
            Return _SubCategoryNr
        End Get
        Set(ByVal value As Short)
            _SubCategoryNr = value
        End Set
    End Property
    ' M-104, Need to add data type byte to satisfy OBJ need to reduce space
    Public Overridable Property CategoryNr() As Byte
        Get
            Return _CategoryNr
        End Get
        Set(ByVal value As Byte)
            _CategoryNr = value
        End Set
    End Property

    ''' <summary>
    ''' True when the entity is new or has changes, so it must be sent for saving.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function
    ''' <summary>
    ''' Exact negation of CheckIfSaveNeeded: true only for entities neither new nor changed, which a
    ''' caller may drop. Change both together.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Duplicate Clone instead use web service to get Class instance
    ''' </summary>
    ''' <returns>Soure Class Values copied into new Class, shallow processed so not for list updates </returns>
    ''' <remarks>CloneMe remains as additional way to copy entity classes </remarks>
    Public Overridable Function CloneMe() As cProductCategory
        ' Copies only the five fields below into a new instance; a field added to this class must
        ' be added here or the copy loses it.
        Dim target As New cProductCategory

        target.ID = _ID
        target.FC_ID = _FC_ID
        target.Name = _Name
        target.SubCategoryNr = _SubCategoryNr
        target.CategoryNr = _CategoryNr

        Return target
    End Function
End Class
End Namespace
