' Defines an error-level validation message saying that a drawing's file name and its referenced
' model disagree.
Imports SolbeLia.Interfaces.Application
Namespace SolbeLia.ObveVik
Public Class DrawingFileNameMismatchValidationMessagePresenter
  Inherits BatchModeItemValidationMessagePresenter

  Friend Sub New(ByVal modePresenter As BatchModePresenter, ByVal item As ItemItemPresenter)
    MyBase.New(modePresenter, "Drawing filename mismatch: this drawing refers to a different model  it's filename suggests.", LogLevel.Error, item)
  End Sub

  ''' <summary>
  ''' Returns False on every call, whatever the item.
  ''' </summary>
  Protected Overrides Function OnValidate() As Boolean
    Return False
  End Function

End Class
End Namespace
