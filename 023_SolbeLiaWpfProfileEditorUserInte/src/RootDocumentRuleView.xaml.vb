' WPF code-behind for the view of RootDocumentRulePresenter. The presenter is kept as DataContext
' so the control's bindings resolve against it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(RootDocumentRulePresenter))>
Partial Public Class RootDocumentRuleView
    Inherits UserControl
    Implements IView

#Region "Public Types"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Replacing DataContext re-evaluates every binding in this control against the new
            ' presenter.
            DataContext = value
        End Set
    End Property
#End Region

#Region "Public Subroutines"

    Public Sub New()
        ' Представление инициализируется.
        InitializeComponent()
    End Sub
#End Region

End Class
