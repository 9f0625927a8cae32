' WPF view marked with the Represents attribute for ActivityEditor and exposed as an IView, whose
' constructor only builds the content defined in its paired XAML.
Imports System.Activities.Presentation.Model
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports SolbeLia.ProfileEditor.Resources.UserInterface.DataTemplates
Imports SolbeLia.ProfileEditor.ProfileEditorMode
Imports SolbeLia.Wpf.ProfileEditor.Icons
Imports SolbeLia.Wpf.UserInterfaceFactory
Imports SolbeLia.Library.Common.Activities
Imports SolbeLia.Library.Controls

<Represents(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView
Implements IView

#Region "Methods"
Public Sub New()
    MyBase.New()
    ' Loads the paired XAML, and named elements stay Nothing until this call runs.
    Me.InitializeComponent()
End Sub


#End Region
End Class
