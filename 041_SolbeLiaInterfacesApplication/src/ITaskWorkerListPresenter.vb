Imports System.Collections.Generic

''' <summary>
''' SelectedWorker is settable so a list view can bind its selection to it.
''' </summary>
Public Interface ITaskWorkerListPresenter
	Inherits IPresenter

	''' <summary>
	''' Gets the workers.
	''' </summary>
	ReadOnly Property Workers As IEnumerable(Of ITaskWorkerPresenter)

	''' <summary>
	''' Gets or sets the selected task list worker.
	''' </summary>
	Property SelectedWorker As ITaskWorkerPresenter


End Interface
