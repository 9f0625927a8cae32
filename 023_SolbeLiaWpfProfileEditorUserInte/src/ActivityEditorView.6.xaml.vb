' WPF user control that acts as the IView for ActivityEditor, holding the editor, a
' ProfileGroupActivityMatcher and the currently selected ActivityEditorMode as per-instance state.
Imports QuaneniaSoftware.Windows.Input
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports SolbeLia.ProfileEditor.ActivityEditorModeCollection
Imports System.Activities.Hosting
Imports System.Activities.Presentation.Document
Imports System.Activities.Validation
Imports System.Windows.Threading
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Activities

<RepresentsAttribute(GetType(ActivityEditor))>
Public Class ActivityEditorView
    Inherits System.Windows.Controls.UserControl
    Implements IView
#Region "    Member Declarations "
    ''' <summary>
    ''' Shared, so every instance of this view uses the same key string.
    ''' </summary>
    Private Shared _workflowDesignerContextKey As String = "ACTIVITYEDITORMODECOLLECTION"
    Private _activityEditor As ActivityEditor
    Private _adapter As ProfileGroupActivityMatcher
    ''' <summary>
    ''' Starts as Nothing until a mode is assigned.
    ''' </summary>
    Private _selectedActivityEditorMode As ActivityEditorMode

#End Region

End Class
