Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application


<Interfaces.Application.Represents(GetType(Global.SolbeLia.ProfileEditor.ActivityEditor))>
Partial Public Class ActivityEditorView
    Inherits UserControl
    Implements IView


End Class
