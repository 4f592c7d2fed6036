' Holds one record that links two Guid keys, FDR_ID and PPro_ID, with a status string and insert
' audit fields, and is serializable and marked for self-validation. The properties store and
' return their backing fields and track no changes of their own, so the save decision comes from
' the base class's isNew and isChanged flags. CheckIfSaveNeeded and RemoveUnchanged are exact
' opposites, and CloneMe copies the field values into a new instance.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace BusinessEntities

    <Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
    Public Class cFoodRulePartProfile : Inherits cWICBusinessObject


#Region " Private Class Members "

        ''' <summary>
        ''' Backing fields for the properties below. CloneMe copies each of them, so a new field
        ''' must also be added there to survive cloning.
        ''' </summary>
        Private _ID As Guid
        Private _FDR_ID As Guid
        Private _PPro_ID As Guid
        Private _Status As String
        Private _InsertStfpID As Guid
        Private _InsertDt As Date
        
#End Region

#Region " Properties "

        Public Overridable Property ID() As Guid
            Get
                Return _ID
            End Get
            Set(ByVal value As Guid)
                _ID = value
            End Set
        End Property

        Public Overridable Property FDR_ID() As Guid
            Get
                Return _FDR_ID
            End Get
            Set(ByVal value As Guid)
                _FDR_ID = value
            End Set
        End Property

        Public Overridable Property PPro_ID() As Guid
            Get
                Return _PPro_ID
            End Get
            Set(ByVal value As Guid)
                _PPro_ID = value
            End Set
        End Property

        Public Overridable Property Status() As String
            Get
                Return _Status
            End Get
            Set(ByVal value As String)
                _Status = value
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

        Public Overridable Property InsertDt() As Date
            Get
                Return _InsertDt
            End Get
            Set(ByVal value As Date)
                _InsertDt = value
            End Set
        End Property

#End Region

#Region " Methods "


        ''' <summary>
        ''' Determines if the EM needs to be saved. 
        ''' </summary>
        Public Overridable Function CheckIfSaveNeeded() As Boolean
            Return MyBase.isNew OrElse MyBase.isChanged
        End Function

        Public Overridable Function RemoveUnchanged() As Boolean
            ' Always the opposite of CheckIfSaveNeeded: True means the record is neither new nor
            ' changed.
            Return Not (MyBase.isNew OrElse MyBase.isChanged)
        End Function


        Public Overridable Function CloneMe() As cFoodRulePartProfile

            ' The copy is filled through the public setters, so it receives only these six values.
            ' Its own base-class isNew and isChanged state is not copied from this one, and every
            ' value is a Guid, Date or String.
            Dim objClone As New cFoodRulePartProfile

            With objClone
                .ID = Me._ID
                .FDR_ID = Me._FDR_ID
                .PPro_ID = Me._PPro_ID
                .Status = Me._Status
                .InsertStfpID = Me._InsertStfpID
                .InsertDt = Me._InsertDt
            End With

            Return objClone

        End Function


#End Region

    End Class


End Namespace
