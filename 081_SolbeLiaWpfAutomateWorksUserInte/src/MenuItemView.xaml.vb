' Menu item view whose Presenter is its DataContext; CType makes the getter throw
' InvalidCastException, not return Nothing, for a DataContext that is not an IPresenter.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(IMenuItemPresenter))>
Partial Public Class MenuItemView
    Inherits UserControl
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
