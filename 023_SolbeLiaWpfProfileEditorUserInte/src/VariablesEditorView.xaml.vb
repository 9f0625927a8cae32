' Holds its presenter as DataContext, making the presenter the source for every binding on this
' view.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for VariablesEditorView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.VariablesEditorPresenter))>
Public Class VariablesEditorView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Assigning a new presenter re-targets the view's bindings, so they read from that
            ' object from then on.
            DataContext = value
        End Set
    End Property

End Class
