' Declares a WPF user control that acts as an IView, adding no code of its own.
Imports System.Windows.Controls
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Interfaces.Application

<Represents(GetType(ActivityEditor))>
Public Class ActivityEditorView
    Inherits UserControl
    Implements IView

End Class
