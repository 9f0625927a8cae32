' User control tagged with Represents for FormatPresenter; assigning Presenter replaces the
' DataContext that its markup binds to.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(FormatPresenter))>
Public Class FormatView : Inherits UserControl : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
