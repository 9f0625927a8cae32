' Routes the group box editor presenter into DataContext, making it the binding source for this
' view.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(GroupBoxEditorPresenter))>
Public Class GroupBoxView
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' DataContext is the only place the presenter is kept, since there is no backing
            ' field.
            DataContext = value
        End Set
    End Property
End Class
