' Keeps its presenter as the DataContext, which is the source for this view's WPF bindings.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for AttributeView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.AttributeEditorPresenter))>
Public Class AttributeView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Assigning a new presenter re-targets the view's existing bindings to it.
            DataContext = value
        End Set
    End Property

End Class
