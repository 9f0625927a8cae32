' Holds its presenter in DataContext, the object that WPF bindings on this view read and write.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for MaxIntegerView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.MaxIntegerValidationEditorPresenter))>
Public Class MaxIntegerView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Setting this re-targets every binding on the view to the newly assigned presenter.
            DataContext = value
        End Set
    End Property

End Class
