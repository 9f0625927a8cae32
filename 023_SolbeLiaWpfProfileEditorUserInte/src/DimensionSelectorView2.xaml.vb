' Maps the Presenter property straight onto the WPF DataContext, so the view's bindings and the
' child elements that inherit it see that presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(DimensionSelectorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DimensionSelectorView2
    Implements IView

#Region "Properties"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region 'Properties

End Class
