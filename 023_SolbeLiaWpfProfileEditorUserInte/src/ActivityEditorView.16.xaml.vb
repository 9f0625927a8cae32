' Declares an empty WPF user control that implements IView and is tagged with the ActivityEditor
' type.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Windows.Controls

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf.UserInterfaceFactory

''' <summary>
''' GetType makes the compiler check that the tagged ActivityEditor type exists.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.ActivityEditor))>
Public Class ActivityEditorView
       Inherits UserControl
       Implements IView

   End Class
