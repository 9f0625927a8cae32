' View for the presenter type named in RepresentsAttribute. Setting Presenter replaces
' DataContext, which rebinds the markup to the new presenter.
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.FileBasedFeatureEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class FileBasedFeatureEditorView2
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
