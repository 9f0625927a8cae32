' Shows a setting variable target editor presenter by storing it as DataContext, the source for
' the view's data bindings.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.SettingVariableTargetEditorPresenter))>
Public Class SettingTargetView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Replacing the presenter makes every inheriting binding in the view re-resolve
            ' against the new one.
            DataContext = value
        End Set
    End Property

End Class
