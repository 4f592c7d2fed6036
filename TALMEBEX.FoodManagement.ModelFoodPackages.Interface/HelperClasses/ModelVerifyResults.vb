' Gathers the outcome of verifying a model: an identifier and description set at construction,
' plus separate lists of ModelError and ProfileError entries. Both lists are created with the
' object and exposed read-only, so callers can add to the same instances but cannot replace them.
' There is no parameterless constructor, so an id and description must be given.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Namespace HelperClasses
''' <summary>
''' Container for model verification results containing collection of ModelErrors.
''' </summary>
Public Class ModelVerifyResults
#Region "Private Members"
    Private _id As Guid
    Private _description As String
    Private _modelErrors As New ClientList(Of ModelError)
    Private _profileErrors As New ClientList(Of ProfileError)

#End Region

#Region "Constructors"
    Public Sub New(ByVal id As Guid, ByVal description As String)
        _id = id
        _description = description
    End Sub
#End Region

#Region "Public Properties"

    Public Property Id() As Guid
        Get
            Return _id
        End Get
        Set(ByVal value As Guid)
            _id = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public ReadOnly Property ModelErrors() As ClientList(Of ModelError)
        Get
            Return _modelErrors
        End Get
    End Property
    Public ReadOnly Property ProfileErrors() As ClientList(Of ProfileError)
        Get
            Return _profileErrors
        End Get
    End Property

#End Region
End Class
End Namespace
