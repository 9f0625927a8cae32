' Stores its presenter in DataContext, so the IView contract and WPF bindings share one value.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ActivityVariableView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.ActivityVariableEditorPresenter))>
Public Class ActivityVariableView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Without a local value, this returns the DataContext inherited from a parent element.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
