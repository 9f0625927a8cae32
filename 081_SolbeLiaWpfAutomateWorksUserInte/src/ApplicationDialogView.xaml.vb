' Dialog-hosted view for the application presenter, chosen by its "ApplicationView" key among
' views of the same interface; Presenter wraps DataContext and returns Nothing when it holds no
' IPresenter.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application


<Represents(GetType(SolbeLia.Interfaces.AutomateWorks.IAutomateWorksApplicationPresenter), "ApplicationView")>
Partial Public Class ApplicationDialogView : Inherits UserControl : Implements IView

#Region "Public Members"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(DataContext, IPresenter)
        End Get

        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

End Class
