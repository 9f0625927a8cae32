Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The steps of a batch process as shown while it runs, each with its status.
    ''' </summary>
    Partial Public Class BatchProcessPresenter
        Inherits Library.PresenterBase

        Private ReadOnly _items As New ObservableCollection(Of BatchProcessStepPresenter)

        Public Sub New(parent As ModePresenterBase)
            MyBase.New(parent.ServiceContainer)
        End Sub

        Public ReadOnly Property Items As ObservableCollection(Of BatchProcessStepPresenter)
            Get
                Return _items
            End Get
        End Property

        Public ReadOnly Property ItemPresenters As ObservableCollection(Of BatchProcessStepPresenter)
            Get
                Return _items
            End Get
        End Property

        Public Event StepStarted As EventHandler(Of BatchProcessStepPresenterEventArgs)
        Public Event StepCompleted As EventHandler(Of BatchProcessStepPresenterEventArgs)
        Public Event StepFailed As EventHandler(Of BatchProcessStepPresenterEventArgs)

        Friend Sub OnStepStarted(stepPresenter As BatchProcessStepPresenter)
            RaiseEvent StepStarted(Me, New BatchProcessStepPresenterEventArgs(stepPresenter))
        End Sub

        Friend Sub OnStepCompleted(stepPresenter As BatchProcessStepPresenter)
            RaiseEvent StepCompleted(Me, New BatchProcessStepPresenterEventArgs(stepPresenter))
        End Sub

        Friend Sub OnStepFailed(stepPresenter As BatchProcessStepPresenter)
            RaiseEvent StepFailed(Me, New BatchProcessStepPresenterEventArgs(stepPresenter))
        End Sub

    End Class

    Public Class BatchProcessStepPresenterEventArgs
        Inherits EventArgs

        Public Sub New(stepPresenter As BatchProcessStepPresenter)
            Me.StepPresenter = stepPresenter
        End Sub

        Public ReadOnly Property StepPresenter As BatchProcessStepPresenter

    End Class

    ''' <summary>
    ''' One step of a batch process and its status.
    ''' </summary>
    Partial Public Class BatchProcessStepPresenter
        Inherits Library.PresenterBase

        Private ReadOnly _parent As BatchProcessPresenter
        Private ReadOnly _step As BatchProcessStep
        Private _status As BatchProcessStepStatus

        Public Sub New(parent As BatchProcessPresenter, [step] As BatchProcessStep)
            MyBase.New(parent.ServiceContainer)
            _parent = parent
            _step = [step]
        End Sub

        Public ReadOnly Property Parent As BatchProcessPresenter
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property [Step] As BatchProcessStep
            Get
                Return _step
            End Get
        End Property

        Public Property Status As BatchProcessStepStatus
            Get
                Return _status
            End Get
            Set(value As BatchProcessStepStatus)
                _status = value
                OnPropertyChanged(New PropertyChangedEventArgs("Status"))
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A step that does nothing and only carries a message for the batch process list.
    ''' </summary>
    Public Class DummyBatchProcessStep
        Inherits BatchProcessStep

        Public Property Message As String

    End Class

    ''' <summary>
    ''' A message about the item grid as a whole (not about one variable).
    ''' </summary>
    Partial Public Class ItemGridErrorPresenter

        Public Property Level As ValidationLevel
        Public Property Message As String

        Public ReadOnly Property IsWarning As Boolean
            Get
                Return Level = ValidationLevel.Warning
            End Get
        End Property

        Public ReadOnly Property IsError As Boolean
            Get
                Return Level = ValidationLevel.Error
            End Get
        End Property

    End Class

End Namespace
