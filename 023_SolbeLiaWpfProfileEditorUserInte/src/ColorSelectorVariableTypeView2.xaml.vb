' Exposes the view's Presenter through the WPF DataContext, so the markup's bindings resolve
' against that presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ColorVariableTypeEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class ColorSelectorVariableTypeView2
    Implements IView

#Region "Properties"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Child elements inherit this DataContext too.
            DataContext = value
        End Set
    End Property

#End Region 'Properties

End Class
