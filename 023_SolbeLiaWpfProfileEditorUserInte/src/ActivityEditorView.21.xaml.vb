Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports SolbeLia.ProfileEditor.Settings

<Represents(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView : Inherits UserControl
    Implements IView

End Class
