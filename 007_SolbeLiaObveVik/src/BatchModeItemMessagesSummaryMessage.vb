' Defines an informational batch-mode message that carries the fixed text "Message summary" for
' one item.
Imports SolbeLia.Interfaces.Application
Namespace SolbeLia.ObveVik
Public Class BatchModeItemMessagesSummaryMessage
  Inherits BatchModeItemMessagePresenter

  Public Sub New(modePresenter As BatchModePresenter, item As ItemItemPresenter)
    MyBase.New(modePresenter, "Message summary", LogLevel.Info, item)
  End Sub

End Class
End Namespace
