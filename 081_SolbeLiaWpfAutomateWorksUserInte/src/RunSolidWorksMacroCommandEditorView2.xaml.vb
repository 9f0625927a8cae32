Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.RunSolidWorksMacroCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Public Class RunSolidWorksMacroCommandEditorView2
 Implements IView

 Public Property Presenter As IPresenter Implements IView.Presenter
  Set(Value As IPresenter)
   ' Setting DataContext overrides any inherited context, and the bindings in this view
   ' re-evaluate against the presenter.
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
