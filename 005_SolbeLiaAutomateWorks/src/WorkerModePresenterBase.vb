Imports SolbeLia.Library.Application

''' <summary>
''' Base of the presenters of the worker's modes.
''' </summary>
Public MustInherit Class WorkerModePresenterBase
    Inherits TypedModePresenter(Of Mode)

    Protected Sub New(mode As Mode)
        MyBase.New(mode)
    End Sub

    Public ReadOnly Property Application As Interfaces.Application.IApplication
        Get
            Return Mode.Application
        End Get
    End Property

    Public ReadOnly Property WorkerApplication As WorkerApplication
        Get
            Return DirectCast(Mode.Application, WorkerApplication)
        End Get
    End Property

End Class
