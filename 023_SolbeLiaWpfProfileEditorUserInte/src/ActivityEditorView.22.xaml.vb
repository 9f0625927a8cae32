' Declares a WPF user control that acts as an IView and is tagged with the ActivityEditor type.
Option Strict On
Option Explicit On
Option Infer Off

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

''' <summary>
''' Code that reads RepresentsAttribute gets the ActivityEditor type from this class.
''' </summary>
<Global.SolbeLia.Interfaces.Application.RepresentsAttribute(GetType(Global.SolbeLia.ProfileEditor.ActivityEditor))>
Public Class ActivityEditorView
    Inherits System.Windows.Controls.UserControl
    Implements SolbeLia.Interfaces.Application.IView
End Class
