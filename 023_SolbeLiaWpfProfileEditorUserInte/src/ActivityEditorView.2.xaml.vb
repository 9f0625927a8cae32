Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Wpf.Helpers

<Theme("Dark")>
<Theme("Light")>
<Represents(GetType(Global.SolbeLia.ProfileEditor.ActivityEditor))>
Partial Public Class ActivityEditorView2
    Inherits UserControl
    Implements IView
End Class

<Represents(GetType(Global.SolbeLia.ProfileEditor.ActivityEditor))>
Partial Public Class ActivityEditorView
    Inherits UserControl
    Implements IView
End Class
