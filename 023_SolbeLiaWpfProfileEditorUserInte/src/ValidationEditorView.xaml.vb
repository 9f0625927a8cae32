' Serves three validation editor presenters, each named by a Represents attribute, and whichever
' one is assigned becomes the DataContext its bindings read.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ValidationEditorView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.RegularVariableValidationEditorPresenter))>
<Represents(GetType(SolbeLia.ProfileEditor.TableItemVariableValidationEditorPresenter))>
<Represents(GetType(SolbeLia.ProfileEditor.ClassificationVariableValidationEditorPresenter))>
Public Class ValidationEditorView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' A DataContext that is not an IPresenter makes this conversion throw, and an unset
            ' one yields the parent's inherited value.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
