Imports SolbeLia.Library

''' <summary>
''' The presenter of the history window.
''' </summary>
Public Class HistoryPresenter
    Inherits PresenterBase

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

End Class
