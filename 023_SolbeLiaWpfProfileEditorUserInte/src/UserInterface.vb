Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.ProfileEditor

<Theme("Light")>
<Theme("Dark")>
<Represents(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView2
Inherits UserControl
Implements IView

End Class

<Represents(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView
Inherits UserControl
Implements IView

End Class
