Imports SolbeLia.ObveVik

''' <summary>
''' Declares no members; editing comes entirely from ListEditorPresenter for ExcelColumnListSection.
''' </summary>
Public Class ExcelColumnListEditorPresenter
    Inherits ListEditorPresenter(Of ExcelColumnListSection)

End Class
