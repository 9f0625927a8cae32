Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.PdmSetFileVariablesCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Public Class PdmSetFileVariablesCommandEditorView2
 Implements IView

 Public Property Presenter As IPresenter Implements IView.Presenter
  Set(Value As IPresenter)
   ' Assigning DataContext is what connects this view's XAML bindings to the given presenter
   ' object.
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
