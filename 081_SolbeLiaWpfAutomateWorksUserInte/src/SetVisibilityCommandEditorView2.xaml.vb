' Presenter maps straight onto DataContext, so the XAML bindings use the assigned presenter as
' their source.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
<Represents(GetType(SolbeLia.AutomateWorks.SetVisibilityCommandEditor))>
  <Theme("Light")>
  <Theme("Dark")>
  Partial Public Class SetVisibilityCommandEditorView2
        Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
      Get
        ' DirectCast throws on a non-IPresenter DataContext, including one inherited from a parent
        ' element.
        Return DirectCast(DataContext, IPresenter)
      End Get
      Set(ByVal value As IPresenter)
        DataContext = value
      End Set
    End Property

  End Class
