' Holds one link between an MRx_ID and a PPro_ID, identified by its own Guid, with a
' DefaultModelIn flag and insert stamps. The isNew constructor fills in a new record, while the
' parameterless one leaves every field at its default so object initializers can set them. One
' CloneMe overload makes an exact copy; the other re-parents a copy under another MRx_ID with a
' fresh ID. CheckIfSaveNeeded and RemoveUnchanged read the inherited isNew and isChanged flags and
' always return opposite values.
Imports System
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

Namespace BusinessEntities

    <Serializable()>
    <HasSelfValidation()>
    Public Class cModRxPartProfile
        Inherits cWICBusinessObject

        Private _displayName As String
        Private _ID As System.Guid
        Private _MRx_ID As System.Guid
        Private _PPro_ID As System.Guid
        Private _DefaultModelIn As Boolean
        Private _InsertStfpID As System.Guid
        Private _InsertDt As System.DateTime

        Public Sub New(ByVal isNew As Boolean, ByVal mrx_id As System.Guid, ByVal ppro_id As System.Guid)

            ' With isNew False the two Guid arguments are ignored and every field keeps its
            ' default, so ID, MRx_ID and PPro_ID stay Guid.Empty. InsertStfpID is never set here
            ' in either case.
            If isNew Then
                _ID = Guid.NewGuid
                _MRx_ID = mrx_id
                _PPro_ID = ppro_id
                _DefaultModelIn = False
                ' Today.Date is the local date at midnight, unlike the parameterized CloneMe,
                ' which stamps Date.UtcNow with its time of day.
                _InsertDt = Today.Date
            End If
        End Sub

        Public Property DisplayName() As String
            Get
                Return _displayName
            End Get
            Set(ByVal value As String)
                _displayName = value
            End Set
        End Property


        ''' <summary>
        ''' Builds a new record under modelRxID with a fresh ID and stfpID as inserter, carrying
        ''' over only PPro_ID and DefaultModelIn. DisplayName is not copied, so the copy's
        ''' DisplayName is Nothing.
        ''' </summary>
        Public Overridable Function CloneMe(ByVal modelRxID As System.Guid, ByVal stfpID As System.Guid) As cModRxPartProfile

            Return New cModRxPartProfile With {
                .ID = Guid.NewGuid,
                .MRx_ID = modelRxID,
                .PPro_ID = Me._PPro_ID,
                .DefaultModelIn = Me._DefaultModelIn,
                .InsertStfpID = stfpID,
                .InsertDt = Date.UtcNow
            }


        End Function

        Public Sub New()
        End Sub

        Public Overridable Property ID() As System.Guid
            Get
                Return _ID
            End Get
            Set(ByVal value As System.Guid)
                _ID = value
            End Set
        End Property

        Public Overridable Property MRx_ID() As System.Guid
            Get
                Return _MRx_ID
            End Get
            Set(ByVal value As System.Guid)
                _MRx_ID = value
            End Set
        End Property

        Public Overridable Property PPro_ID() As System.Guid
            Get
                Return _PPro_ID
            End Get
            Set(ByVal value As System.Guid)
                _PPro_ID = value
            End Set
        End Property

        Public Overridable Property DefaultModelIn() As Boolean
            Get
                Return _DefaultModelIn
            End Get
            Set(ByVal value As Boolean)
                _DefaultModelIn = value
            End Set
        End Property

        Public Overridable Property InsertStfpID() As System.Guid
            Get
                Return _InsertStfpID
            End Get
            Set(ByVal value As System.Guid)
                _InsertStfpID = value
            End Set
        End Property

        Public Overridable Property InsertDt() As System.DateTime
            Get
                Return _InsertDt
            End Get
            Set(ByVal value As System.DateTime)
                _InsertDt = value
            End Set
        End Property

        ''' <summary>
        ''' True for a new or changed record. RemoveUnchanged returns the negation of this
        ''' expression.
        ''' </summary>
        Public Overridable Function CheckIfSaveNeeded() As Boolean

            Return isNew OrElse isChanged

        End Function

        Public Overridable Function RemoveUnchanged() As Boolean

            Return Not (isNew OrElse isChanged)

        End Function

        ''' <summary>
        ''' Copies every field, including ID, so the copy refers to the same record. DisplayName is
        ''' left out, as in the other overload.
        ''' </summary>
        Public Overridable Function CloneMe() As cModRxPartProfile

            Return New cModRxPartProfile With {
                .ID = Me._ID,
                .MRx_ID = Me._MRx_ID,
                .PPro_ID = Me._PPro_ID,
                .DefaultModelIn = Me._DefaultModelIn,
                .InsertStfpID = Me._InsertStfpID,
                .InsertDt = Me._InsertDt
            }

        End Function


    End Class


End Namespace
