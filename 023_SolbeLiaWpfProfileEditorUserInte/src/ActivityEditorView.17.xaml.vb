#Region "Imported Namespaces"

Imports System.Windows.Threading
Imports System.Activities.Presentation
Imports System.Activities.Presentation.Model
Imports System.Activities.Presentation.View
Imports System.Activities.Presentation.Toolbox
Imports System.Activities.Presentation.PropertyInspector
Imports System.Activities.Presentation.Hosting
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

#End Region

<Represents(GetType(ActivityEditor))>
Partial Public Class ActivityEditorView
    Inherits UserControl
    Implements IView


End Class
