' Opening an HTTP connection editor only awaits the base editor presenter's open step with the
' caller's cancellation token.
Imports System.Threading
Imports SolbeLia.ObveVik

Public Class HttpConnectionEditorPresenter
   Inherits EditorPresenter(Of HttpConnectionSectionPresenter)

#Region "Methods"

   Protected Overrides Async Function OpenAsync(cancellationToken As CancellationToken) As Task
      Await MyBase.OpenAsync(cancellationToken)
   End Function

#End Region

End Class
