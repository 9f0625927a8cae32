Imports System.Windows.Controls
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Marked for both the Light and Dark themes. It has no Represents attribute or Presenter property,
''' so no presenter type is linked to it.
''' </summary>
<Theme("Light")>
<Theme("Dark")>
Public Class HookEditorview2
    Inherits UserControl

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
