' Shows a fixed success-level "Copy complete." message for one item in batch mode.
Namespace SolbeLia.ObveVik
Public Class CopyCompleteMessage : Inherits BatchModeItemMessagePresenter
    Friend Sub New(modePresenter As BatchModePresenter, item As ItemItemPresenter)
        MyBase.New(modePresenter, "Copy complete.", LogLevel.Success, item)
    End Sub

End Class
End Namespace
