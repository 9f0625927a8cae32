' View tagged with the EpdmTransitionConditionEditorPresenter type. Its Presenter property is just
' DataContext, cast to IPresenter on read and written directly on set.
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.EpdmTransitionConditionEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class StateHookView2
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
