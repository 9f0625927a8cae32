' Declares a memberless WPF user control implementing IView, attributed with ActivityEditor's
' type.
Imports System.Windows.Controls

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<RepresentsAttribute(GetType(ActivityEditor))>
Public Class ActivityEditorView : Inherits UserControl : Implements IView
End Class
