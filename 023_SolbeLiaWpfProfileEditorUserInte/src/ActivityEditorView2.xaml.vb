Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls

<Theme("Dark")>
<Theme("Light")>
<Represents(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView2
    Inherits UserControl
    Implements IView

End Class
