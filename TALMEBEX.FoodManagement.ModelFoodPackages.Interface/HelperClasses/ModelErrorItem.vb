' Pairs a Guid with a description to give one detail line of a model error. Both start as
' Guid.Empty and an empty string unless the two-argument constructor supplies them, and both stay
' settable.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Namespace HelperClasses
''' <summary>
''' Container for a model error detail.
''' </summary>
Public Class ModelErrorItem

#Region "Private Members"

    Private _id As Guid = Guid.Empty
    Private _description As String = String.Empty

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the arguments as given, so a Nothing description replaces the empty default.
    ''' </summary>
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

#End Region
End Class
End Namespace
