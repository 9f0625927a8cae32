' Presenter is the WPF DataContext under another name, so the markup binds directly to the
' assigned presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(DimensionTextPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DimensionTextView2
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
