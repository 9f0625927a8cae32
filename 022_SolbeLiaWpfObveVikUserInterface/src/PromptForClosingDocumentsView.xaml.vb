' User control tagged with Represents for the presenter nested in PrintModeProcessStatePresenter;
' its Presenter property simply reads and writes DataContext.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(PrintModeProcessStatePresenter.PromptForClosingDocumentsPresenter))>
Public Class PromptForClosingDocumentsView : Inherits UserControl : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
