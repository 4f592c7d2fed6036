' Loads the module: the injected root work item gets a new child work item driven by
' ModuleController, whose Run is called at once, after the base module loading has finished.
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.ObjectBuilder
Imports TALMEBEX.Infrastructure.Interface

Public Class ModuleInitializer
    Inherits ModuleInit

    Private _rootWorkItem As WorkItem

#Region " Initialization "

    <InjectionConstructor()> _
    Public Sub New(<ServiceDependency()> ByVal rootWorkItem As WorkItem)
        _rootWorkItem = rootWorkItem
    End Sub

#End Region

#Region " Module Init "

    Public Overrides Sub Load()
        MyBase.Load()


        _rootWorkItem.WorkItems.AddNew(Of ControlledWorkItem(Of ModuleController))().Controller.Run()
    End Sub

#End Region

End Class
