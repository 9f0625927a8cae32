Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.RunExcelMacroCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Public Class RunExcelMacroCommandEditorView2
 Implements IView

 Public Property Presenter As IPresenter Implements IView.Presenter
  Set(Value As IPresenter)
   ' The presenter becomes the DataContext, so the XAML bindings of this view read from it.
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
