Imports System.Collections.Concurrent
Imports System.Runtime.ExceptionServices
Imports System.Threading

' WinForms tests share one UI thread and must not run side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Runs UI test bodies on one dedicated STA thread, where every form of the tests lives.</summary>
Friend Module Ui

    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private ReadOnly Worker As Thread = StartWorker()

    Private Function StartWorker() As Thread
        Dim t As New Thread(Sub()
                                For Each item As Action In Work.GetConsumingEnumerable()
                                    item()
                                Next
                            End Sub) With {.IsBackground = True}
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>Runs the body on the UI thread and rethrows what it threw.</summary>
    Public Sub Run(ByVal body As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Using done As New ManualResetEventSlim()
            Work.Add(Sub()
                         Try
                             body()
                         Catch ex As Exception
                             failure = ExceptionDispatchInfo.Capture(ex)
                         End Try
                         done.Set()
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then failure.Throw()
    End Sub

End Module

''' <summary>
''' Answers every message box shown while it lives as a user would: clicks the box's button whose text is
''' the answer. Answered holds the caption of each box answered.
''' </summary>
Friend Class MessageBoxAnswerer
    Implements IDisposable

    Public ReadOnly Answered As New List(Of String)
    Private ReadOnly _timer As New System.Windows.Forms.Timer With {.Interval = 50}

    Public Sub New(ByVal answer As String)
        AddHandler _timer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                                        Dim button As Button = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer)
                                        If button Is Nothing Then Continue For
                                        Answered.Add(box.Text)
                                        button.PerformClick()
                                    Next
                                End Sub
        _timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub

End Class
