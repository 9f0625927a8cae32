Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.AutomateWorks.SetRangeValueCommandEditor))>
<Theme("Light")>
<Theme("Dark")>
Public Class SetRangeValueCommandEditorView2
 Implements IView

 Public Property Presenter As IPresenter Implements IView.Presenter
  Set(Value As IPresenter)
   DataContext = Value
  End Set
  Get
   ' DataContext is an Object converted to IPresenter; a context of another type makes this read
   ' fail.
   Return DataContext
  End Get
 End Property

 Public Sub New()

  ' This call is required by the designer.
  InitializeComponent()

  ' Add any initialization after the InitializeComponent() call.

 End Sub

End Class
