' Holds its presenter as DataContext, which makes the presenter the object that this view's
' bindings read.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ReferencedVariableView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.ReferencedVariableEditorPresenter))>
Public Class ReferencedVariableView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Assigning a presenter here moves the view's existing bindings over to the new
            ' object.
            DataContext = value
        End Set
    End Property

End Class
