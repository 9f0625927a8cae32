Imports SolbeLia.Interfaces.Cad

''' <summary>
''' This control takes no presenter itself; its DataContext is set on it or inherited.
''' </summary>
Public Class PdmVaultEditor2
 Public Sub New()

  ' This call is required by the designer.
  InitializeComponent()

  ' Add any initialization after the InitializeComponent() call.
 End Sub

End Class
