' Keeps the view's Presenter in the WPF DataContext, so the markup's bindings read from it.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(CommandVariableTypeEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class CommandVariableTypeView2
    Implements IView

#Region "Properties"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Fails at run time if the DataContext holds something other than an IPresenter.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region 'Properties

End Class
