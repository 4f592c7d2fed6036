' Stand-in for TALMEBEX.Infrastructure.Interface.BusinessEntities, the host's base types for client
' business entities: only the members that the module calls.
Imports System.ComponentModel
Imports System.Reflection
Imports Microsoft.Practices.EnterpriseLibrary.Validation

Namespace TALMEBEX.Infrastructure.Interface.BusinessEntities

    ''' <summary>A serializable list of client entities that sorts and filters by property name.</summary>
    <Serializable()>
    Public Class ClientList(Of T)
        Inherits List(Of T)

        Public Sub New()
        End Sub

        Public Sub New(ByVal items As IEnumerable(Of T))
            MyBase.New(If(items, Enumerable.Empty(Of T)()))
        End Sub

        ''' <summary>Sorts the list by the value of the named property.</summary>
        Public Sub SortList(ByVal propertyName As String, ByVal direction As ListSortDirection)
            Dim prop As PropertyInfo = GetType(T).GetProperty(propertyName)
            Dim sign As Integer = If(direction = ListSortDirection.Descending, -1, 1)
            Dim sorted As List(Of T) = Me.OrderBy(Function(item) item, Comparer(Of T).Create(
                Function(a, b) sign * Comparer.Default.Compare(ValueOf(prop, a), ValueOf(prop, b)))).ToList()
            Clear()
            AddRange(sorted)
        End Sub

        ''' <summary>Adds to result every item whose properties named by the filter's keys equal its values.</summary>
        Public Sub FindIntheList(ByVal filter As Hashtable, ByVal result As ClientList(Of T))
            For Each item As T In Me
                Dim matches As Boolean = True
                For Each entry As DictionaryEntry In filter
                    If Not Object.Equals(ValueOf(GetType(T).GetProperty(CStr(entry.Key)), item), entry.Value) Then
                        matches = False
                        Exit For
                    End If
                Next
                If matches Then result.Add(item)
            Next
        End Sub

        Private Shared Function ValueOf(ByVal prop As PropertyInfo, ByVal item As T) As Object
            If item Is Nothing OrElse prop Is Nothing Then Return Nothing
            Return prop.GetValue(item, Nothing)
        End Function
    End Class

    ''' <summary>
    ''' Base of the client entities. OriginalValues holds the persisted values by property name, as a
    ''' translator loads them: an entity whose OriginalValues is empty is new, and one whose properties
    ''' no longer hold those values is changed.
    ''' </summary>
    <Serializable()>
    Public Class cWICBusinessObject
        Implements IDisposable

        Private ReadOnly _originalValues As New Dictionary(Of String, Object)

        Public ReadOnly Property OriginalValues As Dictionary(Of String, Object)
            Get
                Return _originalValues
            End Get
        End Property

        Public ReadOnly Property isNew As Boolean
            Get
                Return _originalValues.Count = 0
            End Get
        End Property

        Public ReadOnly Property isChanged As Boolean
            Get
                For Each entry As KeyValuePair(Of String, Object) In _originalValues
                    Dim prop As PropertyInfo = Me.GetType().GetProperty(entry.Key)
                    If prop IsNot Nothing AndAlso Not Object.Equals(prop.GetValue(Me, Nothing), entry.Value) Then Return True
                Next
                Return False
            End Get
        End Property

        Public Property LocalInsertDt As Date
        Public Property ModifiedUserName As String
        Public Property ModifiedDate As String
        Public Property LocalModifiedDt As Date
        Public Property LocalModifiedDate As String

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' A validation failure whose Message is the number of its error message, with the parameters
    ''' that fill the message's placeholders.
    ''' </summary>
    Public Class WICValidationResult
        Inherits ValidationResult

        Private ReadOnly _parameters As String()

        Public Sub New(ByVal parameters As List(Of String), ByVal messageCode As String, ByVal target As Object, ByVal key As String)
            Me.New(parameters, messageCode, target, key, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal parameters As List(Of String), ByVal messageCode As String, ByVal target As Object, ByVal key As String, ByVal tag As String, ByVal validator As Object)
            MyBase.New(messageCode, target, key, tag, validator)
            _parameters = If(parameters Is Nothing, New String() {}, parameters.ToArray())
        End Sub

        Public ReadOnly Property Parameters As String()
            Get
                Return _parameters
            End Get
        End Property
    End Class

End Namespace

Namespace TALMEBEX.Infrastructure.Interface.WICExtensions

    ''' <summary>String helpers that the module calls as extensions and as plain functions.</summary>
    Public Module WICStringExtensions
        ''' <summary>True when both strings are equal, ignoring case.</summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsEqual(ByVal value As String, ByVal other As String) As Boolean
            Return String.Equals(value, other, StringComparison.OrdinalIgnoreCase)
        End Function
    End Module

End Namespace

Namespace TALMEBEX.Infrastructure.Interface.Constants
    ' The host's constant classes that the module's own constants extend.
    Public Class CommandNames
    End Class
    Public Class EventTopicNames
    End Class
    Public Class UIExtensionSiteNames
    End Class
    Public Class WorkspaceNames
    End Class
End Namespace
