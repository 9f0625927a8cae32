Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.PdmSetFolderVariablesCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Public Class PdmSetFolderVariablesCommandEditorView2
 Implements IView

 Public Property Presenter As IPresenter Implements IView.Presenter
  Set(Value As IPresenter)
   ' The presenter lives only in DataContext, so bindings and this property always see the same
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
