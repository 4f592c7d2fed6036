' Stand-in for the host infrastructure's base types for module code (TALMEBEX.Infrastructure.Interface):
' the presenter base, the work item controller, the controlled work item and the generic event arguments.
Imports Microsoft.Practices.CompositeUI

Namespace TALMEBEX.Infrastructure.Interface

    ''' <summary>Base of a screen's presenter, built in a work item and set on its view.</summary>
    Public MustInherit Class Presenter(Of TView)
        Implements IDisposable

        Private _view As TView
        Private _saveButton As ToolStripButton

        ''' <summary>Closing or disposing a view that is a control disposes its presenter too.</summary>
        Public Property View As TView
            Get
                Return _view
            End Get
            Set(ByVal value As TView)
                _view = value
                Dim ctl As System.Windows.Forms.Control = TryCast(CObj(value), System.Windows.Forms.Control)
                If ctl IsNot Nothing Then AddHandler ctl.Disposed, Sub(sender, e) Dispose()
            End Set
        End Property

        <ServiceDependency()>
        Public Property WorkItem As WorkItem

        ''' <summary>Called by the view once it has loaded.</summary>
        Public Overridable Sub OnViewReady()
        End Sub

        ''' <summary>Run by the Save button; returns whether the data was saved.</summary>
        Protected Overridable Function Save() As Boolean
            Return True
        End Function

        ''' <summary>Run by the Save button after Save, with its result.</summary>
        Protected Overridable Sub EndSave(ByVal isDone As Boolean)
        End Sub

        Protected Overridable Sub PrepareToClose()
        End Sub

        ''' <summary>Adds a button to the host's tool strip (the ToolStrip service) that runs Save then EndSave.</summary>
        Protected Sub AddSaveTask(ByVal name As String, ByVal text As String)
            _saveButton = New ToolStripButton(text) With {.Name = name}
            AddHandler _saveButton.Click, Sub(sender, e) EndSave(Save())
            WorkItem.Services.Get(Of ToolStrip)(True).Items.Add(_saveButton)
        End Sub

        Protected Sub RemoveSaveTask()
            If _saveButton Is Nothing Then Return
            WorkItem.Services.Get(Of ToolStrip)(True).Items.Remove(_saveButton)
            _saveButton.Dispose()
            _saveButton = Nothing
        End Sub

        ''' <summary>Takes the view out of its workspace and disposes it.</summary>
        Protected Sub CloseView()
            Dim ctl As System.Windows.Forms.Control = TryCast(CObj(_view), System.Windows.Forms.Control)
            If ctl Is Nothing Then Return
            If ctl.Parent IsNot Nothing Then ctl.Parent.Controls.Remove(ctl)
            ctl.Dispose()
        End Sub

        ''' <summary>Plain stand-in: the host shows no system messages section.</summary>
        Protected Sub ShowSystemMessage()
        End Sub

        ''' <summary>Plain stand-in: the host shows no system messages section.</summary>
        Protected Sub RemoveSystemMessage()
        End Sub

        ''' <summary>Leaves the work item: its Save button goes, and it no longer publishes nor answers topics.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveSaveTask()
            If WorkItem IsNot Nothing Then WorkItem.TearDown(Me)
        End Sub
    End Class

    ''' <summary>Base of a module's controller, built in its own work item.</summary>
    Public Class WorkItemController
        <ServiceDependency()>
        Public Property WorkItem As WorkItem

        Public Overridable Sub Run()
        End Sub

        ''' <summary>Builds a new smart part in the work item, shows it in the named workspace and returns it.</summary>
        Protected Function ShowViewInWorkspace(Of TView)(ByVal workspaceName As String) As TView
            Dim view As TView = WorkItem.SmartParts.AddNew(Of TView)()
            WorkItem.Workspaces(workspaceName).Show(view)
            Return view
        End Function
    End Class

    ''' <summary>A work item that builds its controller in itself when it is added under its parent.</summary>
    Public Class ControlledWorkItem(Of TController)
        Inherits WorkItem

        Private _controller As TController

        Public ReadOnly Property Controller As TController
            Get
                Return _controller
            End Get
        End Property

        Protected Overrides Sub OnInitialized()
            MyBase.OnInitialized()
            _controller = BuildNew(Of TController)()
        End Sub
    End Class

    ''' <summary>Event arguments carrying a value, which subscribers may also set to answer.</summary>
    Public Class EventArgs(Of T)
        Inherits System.EventArgs

        Public Sub New()
        End Sub

        Public Sub New(ByVal data As T)
            Me.Data = data
        End Sub

        Public Property Data As T
    End Class

End Namespace
