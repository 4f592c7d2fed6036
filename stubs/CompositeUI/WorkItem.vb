' Stand-in for the Composite UI Application Block (Microsoft.Practices.CompositeUI) and the part of
' ObjectBuilder it uses: work items with services, state, smart parts, child work items and workspaces,
' and the building of objects (constructor and property injection, then joining the event broker).
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports Microsoft.Practices.CompositeUI.Services
Imports Microsoft.Practices.ObjectBuilder

Namespace Microsoft.Practices.CompositeUI

    ''' <summary>A container of services, state, views and child work items; the root one has no parent.</summary>
    Public Class WorkItem
        Private _parent As WorkItem
        Private _eventTopics As EventTopicCollection

        Public ReadOnly Property Services As New ServiceCollection(Me)
        Public ReadOnly Property State As New State()
        Public ReadOnly Property SmartParts As New SmartPartCollection(Me)
        Public ReadOnly Property WorkItems As New WorkItemCollection(Me)
        Public ReadOnly Property Workspaces As New WorkspaceCollection(Me)

        Public ReadOnly Property Parent As WorkItem
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property RootWorkItem As WorkItem
            Get
                Return If(_parent Is Nothing, Me, _parent.RootWorkItem)
            End Get
        End Property

        ''' <summary>The event topics by name, shared by every work item under the same root.</summary>
        Public ReadOnly Property EventTopics As EventTopicCollection
            Get
                If _parent IsNot Nothing Then Return _parent.EventTopics
                If _eventTopics Is Nothing Then _eventTopics = New EventTopicCollection()
                Return _eventTopics
            End Get
        End Property

        Friend Sub Attach(ByVal parent As WorkItem)
            _parent = parent
            OnInitialized()
        End Sub

        ''' <summary>Runs once the work item has been added under its parent.</summary>
        Protected Overridable Sub OnInitialized()
        End Sub

        ''' <summary>Builds an object in this work item: see BuildNew(Type).</summary>
        Public Function BuildNew(Of T)() As T
            Return CType(BuildNew(GetType(T)), T)
        End Function

        ''' <summary>Creates an object through its InjectionConstructor (else its public constructor), every
        ''' parameter getting the service of its type, then builds it up.</summary>
        Public Function BuildNew(ByVal type As Type) As Object
            Dim ctors As ConstructorInfo() = type.GetConstructors()
            Dim ctor As ConstructorInfo = If(ctors.FirstOrDefault(Function(c) c.IsDefined(GetType(InjectionConstructorAttribute), False)), ctors(0))
            Dim args As Object() = ctor.GetParameters().Select(Function(p) Dependency(p.ParameterType)).ToArray()
            Dim obj As Object = Unwrapped(Function() ctor.Invoke(args))
            BuildUp(obj)
            Return obj
        End Function

        ''' <summary>Sets the ServiceDependency and CreateNew properties of an object, then joins its event
        ''' publications and subscriptions to the event broker.</summary>
        Public Sub BuildUp(ByVal obj As Object)
            For Each p As PropertyInfo In obj.GetType().GetProperties()
                If p.IsDefined(GetType(ServiceDependencyAttribute), True) Then
                    p.SetValue(obj, Dependency(p.PropertyType), Nothing)
                ElseIf p.IsDefined(GetType(CreateNewAttribute), True) Then
                    p.SetValue(obj, BuildNew(p.PropertyType), Nothing)
                End If
            Next
            EventTopics.Register(obj)
        End Sub

        ''' <summary>Takes an object's publications and subscriptions out of the event broker.</summary>
        Public Sub TearDown(ByVal obj As Object)
            EventTopics.Unregister(obj)
        End Sub

        Private Function Dependency(ByVal type As Type) As Object
            If type Is GetType(WorkItem) Then Return Me
            Return Services.Get(type, True)
        End Function

        ''' <summary>Runs a reflection call, throwing what the called code threw.</summary>
        Friend Shared Function Unwrapped(ByVal reflectionCall As Func(Of Object)) As Object
            Try
                Return reflectionCall()
            Catch ex As TargetInvocationException
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Throw
            End Try
        End Function
    End Class

    ''' <summary>Services by type; Get searches this work item, then its parents up to the root.</summary>
    Public Class ServiceCollection
        Private ReadOnly _owner As WorkItem
        Private ReadOnly _services As New Dictionary(Of Type, Object)

        Friend Sub New(ByVal owner As WorkItem)
            _owner = owner
        End Sub

        Public Sub Add(Of TService)(ByVal serviceInstance As TService)
            _services(GetType(TService)) = serviceInstance
        End Sub

        Public Function [Get](Of TService)() As TService
            Return CType([Get](GetType(TService), False), TService)
        End Function

        Public Function [Get](Of TService)(ByVal ensureExists As Boolean) As TService
            Return CType([Get](GetType(TService), ensureExists), TService)
        End Function

        Public Function [Get](ByVal serviceType As Type, ByVal ensureExists As Boolean) As Object
            Dim service As Object = Nothing
            If _services.TryGetValue(serviceType, service) Then Return service
            If _owner.Parent IsNot Nothing Then Return _owner.Parent.Services.Get(serviceType, ensureExists)
            If ensureExists Then Throw New ServiceMissingException(serviceType)
            Return Nothing
        End Function
    End Class

    ''' <summary>Values by key; a missing key reads as Nothing.</summary>
    Public Class State
        Private ReadOnly _values As New Dictionary(Of String, Object)

        Default Public Property Item(ByVal key As String) As Object
            Get
                Dim value As Object = Nothing
                _values.TryGetValue(key, value)
                Return value
            End Get
            Set(ByVal value As Object)
                _values(key) = value
            End Set
        End Property

        Public Sub Remove(ByVal key As String)
            _values.Remove(key)
        End Sub
    End Class

    ''' <summary>The views built in a work item. Removing one leaves it working (it stays in the broker).</summary>
    Public Class SmartPartCollection
        Private ReadOnly _owner As WorkItem
        Private ReadOnly _items As New List(Of Object)

        Friend Sub New(ByVal owner As WorkItem)
            _owner = owner
        End Sub

        Public Function AddNew(Of TSmartPart)() As TSmartPart
            Dim smartPart As TSmartPart = _owner.BuildNew(Of TSmartPart)()
            _items.Add(smartPart)
            Return smartPart
        End Function

        Public Sub Remove(ByVal item As Object)
            _items.Remove(item)
        End Sub
    End Class

    Public Class WorkItemCollection
        Private ReadOnly _owner As WorkItem

        Friend Sub New(ByVal owner As WorkItem)
            _owner = owner
        End Sub

        ''' <summary>Creates a child work item of the owner.</summary>
        Public Function AddNew(Of TWorkItem As {WorkItem, New})() As TWorkItem
            Dim child As New TWorkItem()
            child.Attach(_owner)
            Return child
        End Function
    End Class

    ''' <summary>Workspaces by name; a name not found here is looked for in the parents.</summary>
    Public Class WorkspaceCollection
        Private ReadOnly _owner As WorkItem
        Private ReadOnly _workspaces As New Dictionary(Of String, Workspace)

        Friend Sub New(ByVal owner As WorkItem)
            _owner = owner
        End Sub

        Public Sub Add(ByVal workspace As Workspace, ByVal name As String)
            _workspaces(name) = workspace
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Workspace
            Get
                If _workspaces.ContainsKey(name) OrElse _owner.Parent Is Nothing Then Return _workspaces(name)
                Return _owner.Parent.Workspaces(name)
            End Get
        End Property
    End Class

    ''' <summary>Shows views (forms with TopLevel False, or other controls) filling a host control.</summary>
    Public Class Workspace
        Private ReadOnly _host As Control

        Public Sub New(ByVal host As Control)
            _host = host
        End Sub

        Public Sub Show(ByVal smartPart As Object)
            Dim view As Control = CType(smartPart, Control)
            view.Dock = DockStyle.Fill
            _host.Controls.Add(view)
            view.BringToFront()
            view.Show()
        End Sub
    End Class

    ''' <summary>A module's entry point, built in the root work item and loaded by the host.</summary>
    Public Class ModuleInit
        Public Overridable Sub Load()
        End Sub
    End Class

    ''' <summary>The parameter or property gets the service of its type (a WorkItem one gets the work item).</summary>
    <AttributeUsage(AttributeTargets.Parameter Or AttributeTargets.Property)>
    Public Class ServiceDependencyAttribute
        Inherits Attribute
    End Class

End Namespace

Namespace Microsoft.Practices.CompositeUI.Services
    Public Class ServiceMissingException
        Inherits Exception

        Public Sub New(ByVal serviceType As Type)
            MyBase.New(String.Format("No service of type {0} is registered.", serviceType.FullName))
        End Sub
    End Class
End Namespace

Namespace Microsoft.Practices.CompositeUI.SmartParts
    <AttributeUsage(AttributeTargets.Class)>
    Public Class SmartPartAttribute
        Inherits Attribute
    End Class
End Namespace

Namespace Microsoft.Practices.ObjectBuilder
    ''' <summary>The property gets a newly built object of its type, in the same work item.</summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class CreateNewAttribute
        Inherits Attribute
    End Class

    <AttributeUsage(AttributeTargets.Constructor)>
    Public Class InjectionConstructorAttribute
        Inherits Attribute
    End Class
End Namespace
