' One view serves three presenter types, regular, classification and table item variable
' validation editors, so its bindings must work against any of them.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.RegularVariableValidationEditorPresenter))>
<Represents(GetType(SolbeLia.ProfileEditor.ClassificationVariableValidationEditorPresenter))>
<Represents(GetType(SolbeLia.ProfileEditor.TableItemVariableValidationEditorPresenter))>
Public Class ValidationEditorView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Whichever of the three presenters is assigned becomes the DataContext that child
            ' elements inherit.
            DataContext = value
        End Set
    End Property

End Class
