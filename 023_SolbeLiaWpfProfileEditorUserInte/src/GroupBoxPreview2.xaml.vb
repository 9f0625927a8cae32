' Preview view bound to GroupBoxSectionPresenter under the "Preview" key for Light and Dark
' themes, keeping its presenter as DataContext.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(GroupBoxSectionPresenter), "Preview")>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class GroupBoxPreview2
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DirectCast throws if DataContext holds a non-presenter object.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
End Class
