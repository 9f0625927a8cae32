' Lists task workers for selection. The constructor wraps each given ITaskListWorker in a
' TaskWorkerPresenter, and SelectedWorker tracks which one is chosen. The list is built only at
' construction, so workers added to the source afterwards do not appear.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Extensions
Imports SolbeLia.Library.Application
Imports System.ComponentModel

Public Class TaskWorkerListPresenter
    Inherits PresenterBase
    Implements ITaskWorkerListPresenter

    Private _workers As New List(Of ITaskWorkerPresenter)

    Private _selectedWorker As ITaskWorkerPresenter

    Friend Sub New(taskWorkers As IEnumerable(Of ITaskListWorker))
        For Each taskWorker In taskWorkers
            _workers.Add(New TaskWorkerPresenter(taskWorker))
        Next
    End Sub

    Public ReadOnly Property Workers As IEnumerable(Of ITaskWorkerPresenter) Implements ITaskWorkerListPresenter.Workers
        Get
            Return _workers
        End Get
    End Property

    Public Property SelectedWorker As ITaskWorkerPresenter Implements ITaskWorkerListPresenter.SelectedWorker
        Get
            Return _selectedWorker
        End Get
        Set(ByVal value As ITaskWorkerPresenter)
            ' Compared by reference, so selecting the same worker again raises no notification,
            ' and Nothing clears the selection.
            If Not Object.ReferenceEquals(_selectedWorker, value) Then
                _selectedWorker = value
                OnPropertyChanged(New PropertyChangedEventArgs("SelectedWorker"))
            End If
        End Set
    End Property

End Class
