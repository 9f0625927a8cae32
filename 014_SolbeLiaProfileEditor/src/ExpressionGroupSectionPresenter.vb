Imports SolbeLia.ObveVik

''' <summary>
''' A group of expressions.
''' </summary>
Public Class ExpressionGroupSectionPresenter
    Inherits ProfileSectionPresenter(Of ExpressionGroupSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As ExpressionGroupSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New ExpressionGroupSectionEditorPresenter(Me, editorClosed)
    End Function

End Class
