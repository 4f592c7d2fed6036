' Stand-in for the host infrastructure's entity translation (TALMEBEX.Infrastructure.Interface.Services
' and TALMEBEX.Infrastructure.Library.EntityTranslators): translators registered by type pair, and a
' service that translates through them.

Namespace TALMEBEX.Infrastructure.Interface.Services

    ''' <summary>Translates between two types.</summary>
    Public Interface IEntityTranslator
        Function CanTranslate(ByVal targetType As Type, ByVal sourceType As Type) As Boolean
        Function Translate(ByVal service As IEntityTranslatorService, ByVal targetType As Type, ByVal source As Object) As Object
    End Interface

    Public Interface IEntityTranslatorService
        Function Translate(Of T)(ByVal source As Object) As T
        Sub RegisterEntityTranslator(ByVal translator As IEntityTranslator)
        Sub RemoveEntityTranslator(ByVal translator As IEntityTranslator)
    End Interface

    ''' <summary>Translates through the registered translator of each pair of types; arrays element by element.</summary>
    Public Class EntityTranslatorService
        Implements IEntityTranslatorService

        Private ReadOnly _translators As New List(Of IEntityTranslator)

        Public Sub RegisterEntityTranslator(ByVal translator As IEntityTranslator) Implements IEntityTranslatorService.RegisterEntityTranslator
            _translators.Add(translator)
        End Sub

        Public Sub RemoveEntityTranslator(ByVal translator As IEntityTranslator) Implements IEntityTranslatorService.RemoveEntityTranslator
            _translators.Remove(translator)
        End Sub

        Public Function Translate(Of T)(ByVal source As Object) As T Implements IEntityTranslatorService.Translate
            Return CType(Translate(GetType(T), source), T)
        End Function

        Private Function Translate(ByVal targetType As Type, ByVal source As Object) As Object
            If source Is Nothing Then Return Nothing
            If targetType.IsArray AndAlso TypeOf source Is Array Then
                Dim items As Array = CType(source, Array)
                Dim result As Array = Array.CreateInstance(targetType.GetElementType(), items.Length)
                For i As Integer = 0 To items.Length - 1
                    result.SetValue(Translate(targetType.GetElementType(), items.GetValue(i)), i)
                Next
                Return result
            End If
            ' The newest registration of a pair wins, as each screen registers its own translators.
            For i As Integer = _translators.Count - 1 To 0 Step -1
                If _translators(i).CanTranslate(targetType, source.GetType()) Then
                    Return _translators(i).Translate(Me, targetType, source)
                End If
            Next
            Throw New InvalidOperationException(String.Format("No translator from {0} to {1}.", source.GetType().Name, targetType.Name))
        End Function
    End Class

End Namespace

Namespace TALMEBEX.Infrastructure.Library.EntityTranslators

    ''' <summary>A translator between a client business entity and a service entity, both ways.</summary>
    Public MustInherit Class EntityMapperTranslator(Of TBusinessEntity, TServiceEntity)
        Implements TALMEBEX.Infrastructure.Interface.Services.IEntityTranslator

        Public Function CanTranslate(ByVal targetType As Type, ByVal sourceType As Type) As Boolean Implements TALMEBEX.Infrastructure.Interface.Services.IEntityTranslator.CanTranslate
            Return (targetType Is GetType(TBusinessEntity) AndAlso sourceType Is GetType(TServiceEntity)) OrElse
                   (targetType Is GetType(TServiceEntity) AndAlso sourceType Is GetType(TBusinessEntity))
        End Function

        Public Function Translate(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal targetType As Type, ByVal source As Object) As Object Implements TALMEBEX.Infrastructure.Interface.Services.IEntityTranslator.Translate
            If targetType Is GetType(TServiceEntity) Then Return BusinessToService(service, CType(source, TBusinessEntity))
            Return ServiceToBusiness(service, CType(source, TServiceEntity))
        End Function

        Protected MustOverride Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TBusinessEntity) As TServiceEntity
        Protected MustOverride Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TServiceEntity) As TBusinessEntity
    End Class

End Namespace

Namespace TALMEBEX.Infrastructure.Interface
    ''' <summary>What the signed-in user may do on one screen.</summary>
    Public Interface IUnitAccess
        ReadOnly Property CanAdd As Boolean
        ReadOnly Property CanEdit As Boolean
        ReadOnly Property CanDelete As Boolean
    End Interface
End Namespace
