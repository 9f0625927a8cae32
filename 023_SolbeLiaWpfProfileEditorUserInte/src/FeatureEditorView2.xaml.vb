' The presenter is kept in DataContext and the getter casts it back, so a DataContext that is not
' an IPresenter, possibly inherited from a parent, throws on read.
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.FeatureEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class FeatureEditorView2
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
