''' <summary>
''' No Presenter property here; bindings use the DataContext set on this control or inherited from
''' its container.
''' </summary>
Public Class PdmTemplateNameEditor2
 Public Sub New()

  ' This call is required by the designer.
  InitializeComponent()

  ' Add any initialization after the InitializeComponent() call.

 End Sub
End Class
