Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for for Components under Copy Mode.
''' </summary>
<Represents(GetType(ITaskWorkerListPresenter))>
Public Class TaskWorkerListView
    Implements IView

    ''' <summary>
    ''' The presenter is kept in DataContext so bindings can reach it. If it was never set, the
    ''' getter returns the inherited DataContext instead.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
