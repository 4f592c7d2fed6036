' Holds one detail of a profile error: an id, a name, a description, an error number and an
' appended list of string parameters. The five constructors fill different subsets of these.
' Fields a constructor skips keep their defaults of Guid.Empty, an empty string or zero.
' Parameters are added one at a time and returned as a copy.
Imports System.Collections.Generic
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Namespace HelperClasses
''' <summary>
''' Container for a profile error detail.
''' </summary>
Public Class ProfileErrorItem

#Region "Private Members"
    Private _id As Guid = Guid.Empty
    Private _name As String = String.Empty
    Private _description As String = String.Empty
    Private _errorNumber As Integer
    Private _parameters As New List(Of String)

#End Region

#Region "Constructors"
    Public Sub New()
        _errorNumber = 0
    End Sub

    Public Sub New(ByVal description As String)
        _description = description
        _errorNumber = 0
    End Sub

    ''' <summary>
    ''' Use this form for a text-described detail. ErrorNumber stays zero.
    ''' </summary>
    Public Sub New(ByVal id As Guid, ByVal name As String, ByVal description As String)
        _id = id
        _name = name
        _description = description
        _errorNumber = 0
    End Sub

    ''' <summary>
    ''' The counterpart of the form above for coded details: New(id, "x", 7) gives ErrorNumber 7 and
    ''' an empty description.
    ''' </summary>
    Public Sub New(ByVal id As Guid, ByVal name As String, ByVal errorNumber As Integer)
        _id = id
        _name = name
        _errorNumber = errorNumber
        _description = String.Empty
    End Sub

    ''' <summary>
    ''' Leaves id and name at their field defaults, Guid.Empty and an empty string.
    ''' </summary>
    Public Sub New(ByVal errorNumber As Integer)
        _errorNumber = errorNumber
        _description = String.Empty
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

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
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

    Public Property ErrorNumber() As Integer
        Get
            Return _errorNumber
        End Get
        Set(ByVal value As Integer)
            _errorNumber = value
        End Set
    End Property

    Public ReadOnly Property Parameters() As String()
        Get
            ' Returns a fresh copy on each read, so changes to it are lost. Add values with
            ' AddParameter instead.
            Return _parameters.ToArray()
        End Get
    End Property

#End Region

#Region "Public Methods"
    Public Sub AddParameter(ByVal parm As String)
        _parameters.Add(parm)
    End Sub
#End Region

End Class
End Namespace
