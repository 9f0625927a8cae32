''' <summary>
''' Bindings use the DataContext set on this control or, if unset, its container's.
''' </summary>
Public Class PdmVariableNameEditor2
 Public Sub New()

  ' This call is required by the designer.
  InitializeComponent()

  ' Add any initialization after the InitializeComponent() call.

 End Sub
End Class
