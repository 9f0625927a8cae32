' Presenter is stored directly in the WPF DataContext, so the markup binds to the presenter with
' no further code.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(SummaryInfoEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class SummaryInfoView2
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
