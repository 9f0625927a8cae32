' User control tagged with Represents for ExpressionGroupPresenter; the getter's CType throws if
' DataContext holds an object that is not a presenter.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(ExpressionGroupPresenter))>
Public Class ExpressionGroupView : Inherits UserControl : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
