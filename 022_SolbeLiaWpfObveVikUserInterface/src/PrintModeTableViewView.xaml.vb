' User control tagged with Represents for PrintModeTableViewPresenter; its presenter is stored as
' DataContext so that markup bindings resolve against it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(PrintModeTableViewPresenter))>
Public Class PrintModeTableViewView : Inherits UserControl : Implements IView
    
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
