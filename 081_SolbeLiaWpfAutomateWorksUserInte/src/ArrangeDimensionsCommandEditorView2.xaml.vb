Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.ArrangeDimensionsCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Public Class ArrangeDimensionsCommandEditorView2
 Implements IView

 Public Property Presenter As IPresenter Implements IView.Presenter
  Set(Value As IPresenter)
   ' The presenter becomes the DataContext, so every binding in this view's XAML resolves against
   ' it.
   DataContext = Value
  End Set
  Get
   Return DataContext
  End Get
 End Property

 Public Sub New()

  ' This call is required by the designer.
  InitializeComponent()

  ' Add any initialization after the InitializeComponent() call.

 End Sub

End Class
