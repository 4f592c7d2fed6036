' Describes one profile error with a description, an error number and a ClientList of
' ProfileErrorItem details, like ModelError but without parameters. Each constructor sets either
' the description or the number and defaults the other to an empty string or zero, so New(3) gives
' ErrorNumber 3. The item list exists from construction, and the setter can replace it.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Namespace HelperClasses
''' <summary>
''' Container for a profile error containing a description and collection of ProfileErrorItems.
''' </summary>
Public Class ProfileError

#Region "Private Members"
    Private _description As String
    Private _errorNumber As Integer
    Private _profileErrorItems As New ClientList(Of ProfileErrorItem)
#End Region

#Region "Constructors"
    Public Sub New()
        _description = String.Empty
        _errorNumber = 0
    End Sub

    Public Sub New(ByVal description As String)
        _description = description
        _errorNumber = 0
    End Sub

    Public Sub New(ByVal errorNumber As Integer)
        _errorNumber = errorNumber
        _description = String.Empty
    End Sub
#End Region

#Region "Public Properties"
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property ErrorNumber() As Integer
        Get
            Return _errorNumber
        End Get
        Set(ByVal value As Integer)
            _errorNumber = value
        End Set
    End Property

    Public Property ProfileErrorItems() As ClientList(Of ProfileErrorItem)
        Get
            Return _profileErrorItems
        End Get
        Set(ByVal value As ClientList(Of ProfileErrorItem))
            ' Replacing the list drops any items already added to the previous one.
            _profileErrorItems = value
        End Set
    End Property

#End Region
End Class
End Namespace
