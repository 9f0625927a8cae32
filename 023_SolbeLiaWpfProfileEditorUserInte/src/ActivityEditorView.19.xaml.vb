Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Application.UI
Imports SolbeLia.ProfileEditor

<RepresentsAttribute(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView
  Inherits Controls.UserControl
  Implements IView

End Class
