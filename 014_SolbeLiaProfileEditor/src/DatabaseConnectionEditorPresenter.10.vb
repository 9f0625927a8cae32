' Opening this editor only awaits the base editor presenter's open step, passing the same
' cancellation token through.
Imports SolbeLia.ObveVik

Public Class DatabaseConnectionEditorPresenter
   Inherits EditorPresenter(Of DatabaseConnectionSectionPresenter)

#Region "Methods"

   Protected Overrides Async Function OpenAsync(cancellationToken As Threading.CancellationToken) As Task
      Await MyBase.OpenAsync(cancellationToken)
   End Function

#End Region

End Class
