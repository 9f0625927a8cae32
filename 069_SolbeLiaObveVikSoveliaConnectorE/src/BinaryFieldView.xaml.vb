' WPF grid view for binary field presenters; the presenter is kept as DataContext, and reading
' Presenter casts DataContext back.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Interfaces.Application.Represents(GetType(SoveliaBinaryFieldPresenter))>
Partial Public Class BinaryFieldView
  Inherits Grid
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DirectCast(DataContext, IPresenter)
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property

End Class
