' Defines an informational batch-mode message with the fixed text "No messages..." for one item.
Namespace SolbeLia.ObveVik
Public Class NoMessagesMessage
  Inherits BatchModeItemMessagePresenter

  Public Sub New(modePresenter As BatchModePresenter, item As ItemItemPresenter)
    MyBase.New(modePresenter, "No messages...", LogLevel.Info, item)
  End Sub

End Class
End Namespace
