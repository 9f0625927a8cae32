' Pairs this view with its presenter by holding the presenter in DataContext, where the view's
' bindings resolve.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for IsIntegerView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.IsIntegerValidationEditorPresenter))>
Public Class IsIntegerView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' The Object-to-IPresenter conversion here throws if DataContext holds some other
            ' type.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
