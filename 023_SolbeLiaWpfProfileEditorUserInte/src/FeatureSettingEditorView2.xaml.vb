' Exposes its presenter through DataContext so bindings see it. Reading returns Nothing when no
' DataContext is set locally or inherited.
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.FeatureSettingEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class FeatureSettingEditorView2
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
End Class
