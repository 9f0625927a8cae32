' Wraps an ICancellable in a command that is always executable; running it first runs the base
' execution and then calls Cancel on the wrapped object.
Imports SolbeLia.Interfaces.Application

Public Class CancelCommand
    Inherits SolbeLia.Library.CommandPresenterBase

    Private _cancellable As ICancellable

#Region "Init"

    Friend Sub New(cancellable As ICancellable)
        MyBase.New("Modes.CopyMode.CancelCommand")

        _cancellable = cancellable

        CanExecute = True

    End Sub

#End Region

    Public ReadOnly Property Cancellable As ICancellable
        Get
            Return _cancellable
        End Get
    End Property


    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        _cancellable.Cancel()
    End Sub

End Class
