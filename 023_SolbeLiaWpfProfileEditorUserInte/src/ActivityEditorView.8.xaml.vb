Option Explicit On
Option Infer On

Imports System.Windows.Controls
Imports SolbeLia.ProfileEditor

''' ---------------------------------------------------------------------------------------------
''' <summary>
''' Represents the Activity Editor View.</summary>
''' ---------------------------------------------------------------------------------------------
<Interfaces.Application.Represents(GetType(ActivityEditor))>
Public Class ActivityEditorView
    Inherits UserControl
    Implements Interfaces.Application.IView

End Class
