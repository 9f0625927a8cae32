' Stores its presenter in DataContext, so property reads and the XAML bindings both use that one
' object.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for VariableEditorView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.VariableEditorPresenter))>
Public Class VariableEditorView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' If no local value is set, this returns the DataContext inherited from a parent
            ' element.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
