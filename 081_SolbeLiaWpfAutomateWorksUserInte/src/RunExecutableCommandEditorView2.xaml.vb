Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.RunExecutableCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Public Class RunExecutableCommandEditorView2
 Implements IView

 Public Property Presenter As IPresenter Implements IView.Presenter
  Set(Value As IPresenter)
   DataContext = Value
  End Set
  Get
   ' Reads DataContext back, so a context inherited from a parent element is returned as well.
   Return DataContext
  End Get
 End Property

 Public Sub New()

  ' This call is required by the designer.
  InitializeComponent()

  ' Add any initialization after the InitializeComponent() call.

 End Sub

End Class
