' Stand-in for Microsoft.Practices.EnterpriseLibrary.Validation (the Validation Application Block):
' only the self-validation members that the module calls.
Imports System.Reflection

Namespace Microsoft.Practices.EnterpriseLibrary.Validation

    ''' <summary>Runs the self-validation methods of an object.</summary>
    Public NotInheritable Class Validation
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Calls every method marked SelfValidation on a class marked HasSelfValidation, handing each
        ''' the same ValidationResults, and returns it.
        ''' </summary>
        Public Shared Function Validate(Of T)(ByVal target As T) As ValidationResults
            Dim results As New ValidationResults
            If target Is Nothing Then Return results
            Dim type As Type = target.GetType()
            If Not type.IsDefined(GetType(Validators.HasSelfValidationAttribute), True) Then Return results
            ' Only methods marked SelfValidation run in this stub. The Validation Application
            ' Block's Validate also runs the validators that attributes and configuration attach
            ' to the type and its members, so those checks are never applied here.
            For Each method As MethodInfo In type.GetMethods(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                If method.IsDefined(GetType(Validators.SelfValidationAttribute), True) Then
                    method.Invoke(target, New Object() {results})
                End If
            Next
            Return results
        End Function
    End Class

    ''' <summary>The results of one validation.</summary>
    Public Class ValidationResults
        Implements IEnumerable(Of ValidationResult)

        Private ReadOnly _results As New List(Of ValidationResult)

        Public Sub AddResult(ByVal result As ValidationResult)
            _results.Add(result)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _results.Count
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return _results.Count = 0
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of ValidationResult) Implements IEnumerable(Of ValidationResult).GetEnumerator
            Return _results.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _results.GetEnumerator()
        End Function
    End Class

    ''' <summary>One validation failure.</summary>
    Public Class ValidationResult
        Private ReadOnly _message As String
        Private ReadOnly _target As Object
        Private ReadOnly _key As String
        Private ReadOnly _tag As String
        Private ReadOnly _validator As Object

        Public Sub New(ByVal message As String, ByVal target As Object, ByVal key As String, ByVal tag As String, ByVal validator As Object)
            _message = message
            _target = target
            _key = key
            _tag = tag
            _validator = validator
        End Sub

        Public ReadOnly Property Message As String
            Get
                Return _message
            End Get
        End Property

        Public ReadOnly Property Target As Object
            Get
                Return _target
            End Get
        End Property

        Public ReadOnly Property Key As String
            Get
                Return _key
            End Get
        End Property

        Public ReadOnly Property Tag As String
            Get
                Return _tag
            End Get
        End Property

        Public ReadOnly Property Validator As Object
            Get
                Return _validator
            End Get
        End Property
    End Class

End Namespace

Namespace Microsoft.Practices.EnterpriseLibrary.Validation.Validators

    ''' <summary>Marks a class whose SelfValidation methods Validation.Validate runs.</summary>
    <AttributeUsage(AttributeTargets.Class, Inherited:=True)>
    Public NotInheritable Class HasSelfValidationAttribute
        Inherits Attribute
    End Class

    ''' <summary>Marks a Sub(results As ValidationResults) that validates its object.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class SelfValidationAttribute
        Inherits Attribute
    End Class

End Namespace
