' Presenter for a data column section that opens a DataColumnEditorPresenter as its editor and
' shows the section's name as its header.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class DataColumnSectionPresenter
    Inherits ProfileSectionPresenter(Of DataColumnSection)

    Public Sub New(services As IServiceContainer, profileSection As DataColumnSection)
        MyBase.New(services, profileSection)
    End Sub

    ''' <summary>
    ''' The hideAdvancedSettings flag is ignored here.
    ''' </summary>
    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New DataColumnEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
