' Code-behind for the ConfiguratorDropdownItem view. Presenter is stored as DataContext, and the
' getter casts with CType.
Option Explicit On
Option Strict On

Imports System.Windows.Controls
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(ConfiguratorDropdownItem))>
Partial Public Class ConfiguratorDropdownItemView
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
