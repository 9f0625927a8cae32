' A WPF user control that implements IView and carries a Represents attribute naming
' ActivityEditor; it declares no members of its own.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ActivityEditor))>
Public Class ActivityEditorView
    Inherits System.Windows.Controls.UserControl
    Implements IView

End Class
