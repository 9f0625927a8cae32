' Maps the Presenter property onto the WPF DataContext, which makes the assigned presenter the
' binding source for this view.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(TemporaryVariableEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class TemporaryVariableView2
    Implements IView

#Region "Properties"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Returns Nothing when the DataContext is Nothing.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region 'Properties

End Class
