' Code-behind linking a view to its presenter: the Presenter property stores the presenter as
' DataContext, so the markup's bindings resolve against it.
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.CreateSectionFeatureEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class CreateSectionFeatureEditorView2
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
