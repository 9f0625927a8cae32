Namespace SolbeLia.ObveVik
''' <summary>
''' Adds no members to UserInterfaceElementPresenter; all behavior is inherited.
''' </summary>
Public Class CommandPresenter
    Inherits UserInterfaceElementPresenter
End Class
End Namespace
