' Keeps the Presenter in the WPF DataContext, so the view's bindings and the child elements that
' inherit it all resolve against it.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(VariableTargetPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class VariableTargetView2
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
