' The only logic here maps the Presenter property onto the WPF DataContext, which makes the
' presenter the binding source for the markup.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(DateSelectorVariableTypeEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DateSelectorVariableTypeView2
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
