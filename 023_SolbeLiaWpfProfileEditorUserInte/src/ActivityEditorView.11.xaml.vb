' A WPF UserControl implementing IView, tagged by the Represents attribute with the ActivityEditor
' type.
Imports System.Windows.Controls
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Interfaces.Application

<Represents(GetType(ActivityEditor))>
Public Class ActivityEditorView
    Inherits UserControl
    Implements IView
End Class
