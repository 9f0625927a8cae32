' Exposes the WPF DataContext as the view's Presenter, so assigning a presenter makes it the
' binding source for the whole view.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ReferencedVariableEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class ReferencedVariableView2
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
