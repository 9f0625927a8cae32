Public Class TaskList
    Inherits List(Of Interfaces.Application.ITask)

End Class

''' <summary>
''' A small piece of work that is part
''' of a larger workflow.
''' </summary>
''' <remarks>
''' Inherit this abstract base class to create 
''' custom tasks and add instances to
''' a task collection of any task list worker
''' </remarks>
Public MustInherit Class Task
    Inherits ObservableBase(Of Interfaces.Application.IFeed)
    Implements Interfaces.Application.ITask

    ' fields
    Private _isCanceled As Boolean

    Private _isWorking As Boolean

    ' constructors and finalizers 
    Protected Sub New()

    End Sub

    ' methods
    Public Overridable Function ToXml() As Xml.Linq.XElement Implements Interfaces.Application.ITask.ToXml
        ' Only an empty element named after the concrete type; subclasses override this to add
        ' their state.
        Return New Xml.Linq.XElement(Me.GetType().Name)
    End Function

    ''' <summary>
    ''' Sets the requested flag for cancellation.
    ''' </summary>
    Public Sub Cancel() Implements Interfaces.Application.ICancellable.Cancel

        ' Cancellation is cooperative: only the flag is set, and Execute must check IsCanceled
        ' itself. The flag is never cleared in this class.
        Me._isCanceled = True

    End Sub

    Public ReadOnly Property IsCanceled As Boolean Implements Interfaces.Application.ICancellable.IsCanceled
        Get
            Return Me._isCanceled
        End Get
    End Property

    Public ReadOnly Property IsWorking As Boolean Implements Interfaces.Application.ICancellable.IsWorking
        Get
            Return Me._isWorking
        End Get
    End Property

    ' methods
    Public MustOverride Sub Execute()

    ''' <summary>
    ''' IsWorking is True while Execute runs through ITask, as a task list worker runs it.
    ''' </summary>
    Private Sub ITask_Execute() Implements Interfaces.Application.ITask.Execute
        Me._isWorking = True
        Try
            Execute()
        Finally
            Me._isWorking = False
        End Try
    End Sub

End Class
