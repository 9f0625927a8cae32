Imports SolbeLia.ObveVik

''' <summary>
''' A variable of the profile: the header is the variable's name.
''' </summary>
Public Class VariableSectionPresenter
    Inherits ProfileSectionPresenter(Of VariableSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As VariableSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Sub New(parent As ProfileSectionPresenter, section As VariableSection)
        MyBase.New(parent, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New VariableEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.InternalCreateContextMenu()
        menu.Children.Add(New CopyVariableIdToClipboardContextMenu(menu))
        Return menu
    End Function

End Class

''' <summary>
''' The editor of a variable: its name, key, description, behaviour and data type.
''' </summary>
Public Class VariableEditorPresenter
    Inherits GenericEditorPresenter(Of VariableSectionPresenter)

    Friend Sub New(section As VariableSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

End Class
