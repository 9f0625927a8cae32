Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.DeleteConfigurationCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Public Class DeleteConfigurationCommandEditorView2
 Implements IView

 Public Property Presenter As IPresenter Implements IView.Presenter
  Set(Value As IPresenter)
   ' Setting DataContext here replaces any context inherited from the parent, and the XAML
   ' bindings re-evaluate against it.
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
