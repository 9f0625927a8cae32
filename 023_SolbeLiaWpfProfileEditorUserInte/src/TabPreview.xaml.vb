' Stores the tab section presenter in DataContext so this preview's bindings read from it.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(TabSectionPresenter), "Preview")>
Public Class TabPreview
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' The cast throws if DataContext has been set to something other than a presenter.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
