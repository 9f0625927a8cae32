' WPF grid view for searching for an existing item. The assigned presenter is kept as DataContext,
' so XAML bindings resolve against it, and Presenter reads it back with a cast.
Imports System.Windows
Imports System.Windows.Controls

<Interfaces.Application.Represents(GetType(SearchForExistingItemPresenter))>
Partial Public Class SearchForExistingItemView
  Inherits System.Windows.Controls.Grid
  Implements Interfaces.Application.IView

  Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
    Get
      Return DirectCast(DataContext, Interfaces.Application.IPresenter)
    End Get
    Set(value As Interfaces.Application.IPresenter)
      DataContext = value
    End Set
  End Property

End Class
