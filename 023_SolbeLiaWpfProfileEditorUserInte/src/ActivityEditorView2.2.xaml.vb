' A second WPF user control for ActivityEditor, like ActivityEditorView, but it also carries Theme
' attributes for "Dark" and "Light" and likewise declares no members.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ActivityEditor))>
<Theme("Dark")>
<Theme("Light")>
Public Class ActivityEditorView2
    Inherits System.Windows.Controls.UserControl
    Implements IView

End Class
