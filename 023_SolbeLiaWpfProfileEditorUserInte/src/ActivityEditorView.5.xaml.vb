' Declares a WPF user control that implements IView, adds no members here, and carries an
' attribute naming the ActivityEditor type.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Wpf.ProfileEditor.Icons
Imports SolbeLia.Wpf.UserInterfaceFactory
Imports System.Activities.Presentation
Imports System.Windows.Controls
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Common

''' <summary>
''' The attribute names the ActivityEditor type by its full ProfileEditor namespace path.
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.ActivityEditor))>
Public Class ActivityEditorView
    Inherits UserControl
    Implements IView
End Class
