Imports SolbeLia.ObveVik

''' <summary>
''' A column of a table view.
''' </summary>
Public Class TableColumnSectionPresenter
    Inherits ProfileSectionPresenter(Of TableColumnSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As TableColumnSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New TableColumnEditorPresenter(Me, editorClosed)
    End Function

End Class
