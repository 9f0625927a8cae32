Imports SolbeLia.ObveVik

''' <summary>
''' The directory name definitions node.
''' </summary>
Public Class DirectoryNamesSectionPresenter
    Inherits ProfileSectionPresenter(Of DirectoryNamesSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As DirectoryNamesSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New DirectoryNamesEditorPresenter(Me, editorClosed)
    End Function

End Class
