' Editor presenter for PurgeCommand that adds nothing to its generic base.
Imports SolbeLia.Interfaces.Cad

Public Class PurgeCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of PurgeCommand)
    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class
