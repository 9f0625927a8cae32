Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls

<Represents(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView
    Inherits UserControl
    Implements IView

End Class
