' Exposes its presenter through DataContext, the object that this view's WPF bindings resolve
' against.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for TemporaryVariableView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.TemporaryVariableEditorPresenter))>
Public Class TemporaryVariableView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Setting Nothing removes the local value, and any DataContext inherited from a parent
            ' then applies.
            DataContext = value
        End Set
    End Property

End Class
