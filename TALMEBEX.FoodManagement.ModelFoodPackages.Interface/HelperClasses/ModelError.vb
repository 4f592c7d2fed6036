' Collects one model error: a description, an error number, detail items and an ordered list of
' string parameters. Each constructor sets either the description or the number and defaults the
' other, so New(5) yields ErrorNumber 5 with an empty description. Callers fill or swap the detail
' list, while parameters can only be appended and are read back as a copied array.
Imports System.Collections.Generic
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Namespace HelperClasses
''' <summary>
''' Container for a model error containing a description and collection of ModelErrorItems.
''' </summary>
Public Class ModelError

#Region "Private Members"
    Private _description As String
    Private _errorNumber As Integer
    ''' <summary>
    ''' Created with the object, so ModelErrorItems starts empty rather than Nothing.
    ''' </summary>
    Private _modelErrorItems As New ClientList(Of ModelErrorItem)
    Private _parameters As New List(Of String)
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

    Public Property ModelErrorItems() As ClientList(Of ModelErrorItem)
        Get
            Return _modelErrorItems
        End Get
        Set(ByVal value As ClientList(Of ModelErrorItem))
            _modelErrorItems = value
        End Set
    End Property

    Public ReadOnly Property Parameters() As String()
        Get
            ' ToArray builds a new array on each read, so edits to it never reach the stored list.
            Return _parameters.ToArray
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Appends in call order with no check, so duplicates are kept.
    ''' </summary>
    Public Sub AddParameter(ByVal parm As String)
        _parameters.Add(parm)
    End Sub

#End Region
End Class
End Namespace
