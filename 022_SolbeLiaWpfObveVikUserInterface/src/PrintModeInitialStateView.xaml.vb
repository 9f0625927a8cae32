' User control tagged with Represents for PrintModeInitialStatePresenter; a DataContext of Nothing
' makes Presenter return Nothing rather than throw.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(PrintModeInitialStatePresenter))>
Public Class PrintModeInitialStateView : Inherits UserControl : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
