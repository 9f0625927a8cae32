Imports SolbeLia.Interfaces.Application

Namespace Global.SolbeLia.Library.Application

    ''' <summary>
    ''' Presenter of a mode of type T. Built on the mode, it serves the mode's services; built on an
    ''' application (or another container) alone, Mode is Nothing.
    ''' </summary>
    Public Class TypedModePresenter(Of T As Mode)
        Inherits PresenterBase

        Private ReadOnly _mode As T

        Public Sub New(mode As T)
            MyBase.New(mode)
            _mode = mode
        End Sub

        Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer)
            MyBase.New(serviceContainer)
        End Sub

        Public ReadOnly Property Mode As T
            Get
                Return _mode
            End Get
        End Property

    End Class

End Namespace
