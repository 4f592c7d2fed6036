' Stand-in for the Composite UI Application Block's event broker (Microsoft.Practices.CompositeUI.EventBroker
' and the EventTopics of a work item): named topics joining published events to subscribing methods.
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Practices.CompositeUI.EventBroker

Namespace Microsoft.Practices.CompositeUI

    ''' <summary>The topics by name; a topic is created when first named.</summary>
    Public Class EventTopicCollection
        Private ReadOnly _topics As New Dictionary(Of String, EventTopic)

        Default Public ReadOnly Property Item(ByVal name As String) As EventTopic
            Get
                If Not _topics.ContainsKey(name) Then _topics(name) = New EventTopic()
                Return _topics(name)
            End Get
        End Property

        ''' <summary>Joins the object's EventPublication events and EventSubscription methods to their topics.</summary>
        Friend Sub Register(ByVal obj As Object)
            For Each ev As EventInfo In obj.GetType().GetEvents()
                For Each attr As EventPublicationAttribute In ev.GetCustomAttributes(GetType(EventPublicationAttribute), True)
                    Item(attr.Topic).AddPublication(obj, ev)
                Next
            Next
            For Each method As MethodInfo In obj.GetType().GetMethods()
                For Each attr As EventSubscriptionAttribute In method.GetCustomAttributes(GetType(EventSubscriptionAttribute), True)
                    Item(attr.Topic).AddSubscription(obj, method)
                Next
            Next
        End Sub

        Friend Sub Unregister(ByVal obj As Object)
            For Each topic As EventTopic In _topics.Values
                topic.Remove(obj)
            Next
        End Sub
    End Class

    ''' <summary>A named topic: firing it, or raising an event published on it, calls every subscriber.</summary>
    Public Class EventTopic
        Private ReadOnly _subscriptions As New List(Of Subscription)
        Private ReadOnly _publications As New List(Of Publication)

        ''' <summary>Calls every subscriber with sender and e. Every topic reaches all work items.</summary>
        Public Sub Fire(ByVal sender As Object, ByVal e As System.EventArgs, ByVal workItem As WorkItem, ByVal scope As PublicationScope)
            For Each s As Subscription In _subscriptions.ToArray()
                ' A subscriber that left during this firing (e.g. a closed view's presenter) is not called.
                If _subscriptions.Contains(s) Then s.Invoke(sender, e)
            Next
        End Sub

        Friend Sub AddSubscription(ByVal target As Object, ByVal method As MethodInfo)
            _subscriptions.Add(New Subscription(target, method))
        End Sub

        Friend Sub AddPublication(ByVal source As Object, ByVal ev As EventInfo)
            _publications.Add(New Publication(Me, source, ev))
        End Sub

        Friend Sub Remove(ByVal obj As Object)
            _subscriptions.RemoveAll(Function(s) s.Target Is obj)
            For Each p As Publication In _publications.Where(Function(x) x.Source Is obj).ToList()
                p.Detach()
                _publications.Remove(p)
            Next
        End Sub

        ''' <summary>A subscribing method, called on the thread that subscribed it (the UI thread).</summary>
        Private Class Subscription
            Public ReadOnly Target As Object
            Private ReadOnly _method As MethodInfo
            Private ReadOnly _thread As Thread = Thread.CurrentThread
            Private ReadOnly _context As SynchronizationContext = SynchronizationContext.Current

            Public Sub New(ByVal target As Object, ByVal method As MethodInfo)
                Me.Target = target
                _method = method
            End Sub

            Public Sub Invoke(ByVal sender As Object, ByVal e As System.EventArgs)
                Dim handler As Func(Of Object) = Function() _method.Invoke(Target, New Object() {sender, e})
                If _context Is Nothing OrElse Thread.CurrentThread Is _thread Then
                    WorkItem.Unwrapped(handler)
                Else
                    _context.Send(Sub(state) WorkItem.Unwrapped(handler), Nothing)
                End If
            End Sub
        End Class

        ''' <summary>A handler added to a published event that fires the topic.</summary>
        Private Class Publication
            Public ReadOnly Source As Object
            Private ReadOnly _topic As EventTopic
            Private ReadOnly _event As EventInfo
            Private ReadOnly _handler As [Delegate]

            Public Sub New(ByVal topic As EventTopic, ByVal source As Object, ByVal ev As EventInfo)
                _topic = topic
                Me.Source = source
                _event = ev
                _handler = [Delegate].CreateDelegate(ev.EventHandlerType, Me, GetType(Publication).GetMethod("OnRaised"))
                ev.AddEventHandler(source, _handler)
            End Sub

            Public Sub OnRaised(ByVal sender As Object, ByVal e As System.EventArgs)
                _topic.Fire(sender, e, Nothing, PublicationScope.Global)
            End Sub

            Public Sub Detach()
                _event.RemoveEventHandler(Source, _handler)
            End Sub
        End Class
    End Class

End Namespace

Namespace Microsoft.Practices.CompositeUI.EventBroker

    Public Enum ThreadOption
        ''' <summary>The handler runs on the user interface thread.</summary>
        UserInterface
    End Enum

    Public Enum PublicationScope
        ''' <summary>The topic reaches every work item.</summary>
        [Global]
    End Enum

    ''' <summary>Marks a Public Sub (sender, e) as a subscriber of a topic.</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class EventSubscriptionAttribute
        Inherits Attribute

        Public Sub New(ByVal topic As String)
            Me.Topic = topic
        End Sub

        Public Sub New(ByVal topic As String, ByVal threadOption As ThreadOption)
            Me.Topic = topic
            Thread = threadOption
        End Sub

        Public ReadOnly Property Topic As String
        Public Property Thread As ThreadOption
    End Class

    ''' <summary>Marks a Public Event whose raising fires a topic.</summary>
    <AttributeUsage(AttributeTargets.Event, AllowMultiple:=True)>
    Public Class EventPublicationAttribute
        Inherits Attribute

        Public Sub New(ByVal topic As String, ByVal scope As PublicationScope)
            Me.Topic = topic
            Me.Scope = scope
        End Sub

        Public ReadOnly Property Topic As String
        Public ReadOnly Property Scope As PublicationScope
    End Class

End Namespace
