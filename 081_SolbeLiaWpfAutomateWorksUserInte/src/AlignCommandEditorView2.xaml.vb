' Keeps the presenter only in DataContext, so this property and the XAML bindings read one object.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
<Represents(GetType(SolbeLia.AutomateWorks.AlignCommandEditor))>
  <Theme("Light")>
  <Theme("Dark")>
  Partial Public Class AlignCommandEditorView2
        Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
      Get
        ' TryCast yields Nothing when DataContext, possibly inherited from a parent element, is
        ' not an IPresenter.
        Return TryCast(DataContext, IPresenter)
      End Get
      Set(ByVal value As IPresenter)
        DataContext = value
      End Set
    End Property

  End Class
