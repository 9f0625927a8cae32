' Defines a batch-mode message whose text is the log level formatted in front of " test message."
Namespace SolbeLia.ObveVik
Public Class TestMessage
  Inherits BatchModeItemMessagePresenter
  Public Sub New(modePresenter As BatchModePresenter, ByVal message As String, ByVal logLevel As LogLevel, ByVal item As ItemItemPresenter)
    MyBase.New(modePresenter, String.Format("{0} test message.", logLevel), logLevel, item)
  End Sub
End Class
End Namespace
