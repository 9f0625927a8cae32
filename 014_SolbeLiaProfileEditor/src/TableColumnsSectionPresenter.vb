Imports SolbeLia.ObveVik

''' <summary>
''' The columns of a table view.
''' </summary>
Public Class TableColumnsSectionPresenter
    Inherits ProfileSectionPresenter(Of TableColumnsSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As TableColumnsSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New TableColumnsEditorPresenter(Me, editorClosed)
    End Function

End Class
