Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.ConfigurationCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Public Class ConfigurationCommandEditorView2
 Implements IView

 Public Property Presenter As IPresenter Implements IView.Presenter
  Set(Value As IPresenter)
   DataContext = Value
  End Set
  Get
   ' Returns whatever DataContext holds, including a value inherited from a parent element when
   ' none was set.
   Return DataContext
  End Get
 End Property

 Public Sub New()

  ' This call is required by the designer.
  InitializeComponent()

  ' Add any initialization after the InitializeComponent() call.

 End Sub

End Class
