' Declares non-generic editor presenters by closing the generic EditorPresenter and
' ListEditorPresenter bases over specific types, adding no members, so every behavior comes from
' those bases.
Imports SolbeLia.Interfaces.Application


Public Class DatabaseConnectionEditorPresenter
    Inherits EditorPresenter(Of DatabaseConnectionSectionPresenter)


End Class

Public Class HttpConnectionEditorPresenter
    Inherits EditorPresenter(Of HttpConnectionSectionPresenter)


End Class


''' <summary>
''' The list editors are parameterized by SolbeLia.ObveVik section types directly, whereas the two
''' editors above take section presenter types.
''' </summary>
Public Class JsonHttpListEditorPresenter
    Inherits ListEditorPresenter(Of SolbeLia.ObveVik.JsonHttpListSection)


End Class

Public Class QueryListEditorPresenter
    Inherits ListEditorPresenter(Of SolbeLia.ObveVik.QueryListSection)


End Class

Public Class TextFileListEditorPresenter
    Inherits ListEditorPresenter(Of SolbeLia.ObveVik.TextFileSection)


End Class
