' Hosts the history editor, storing its presenter as the WPF DataContext so the view's bindings
' read from that presenter.
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Interfaces.Application
<Represents(GetType(HistoryPresenter))>
Public Class HistoryView
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
