' Hosts the document export editor by storing its presenter as the WPF DataContext, so bindings
' resolve against the presenter.
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Interfaces.Application
<Represents(GetType(PrintModeDocumentExportEditorPresenter))>
Public Class DocumentExportEditorView
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
