Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.GotoCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Public Class GotoCommandEditorView2
 Implements IView

 Public Property Presenter As IPresenter Implements IView.Presenter
  Set(Value As IPresenter)
   DataContext = Value
  End Set
  Get
   ' No field backs this property, so changing DataContext directly also changes the presenter
   ' returned here.
   Return DataContext
  End Get
 End Property

 Public Sub New()

  ' This call is required by the designer.
  InitializeComponent()

  ' Add any initialization after the InitializeComponent() call.

 End Sub

End Class
