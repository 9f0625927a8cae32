' Stores the presenter as DataContext so the markup's bindings target it. The getter's CType cast
' throws InvalidCastException if DataContext holds some other object.
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.SetActivityArgumentFeatureSectionEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class SetActivityArgumentFeatureSectionEditorView2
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
