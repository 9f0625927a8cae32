' Holds one item found during tree enumeration, with its depth and its parent, which is Nothing at
' top level.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    Partial Public Class TableViewGridPresenter
        Inherits PresenterBase
        Public Structure ParentEnumeratorResult
            Public Level As Integer
            Public Child As TableViewItemPresenter
            Public Parent As TableViewItemPresenter
        End Structure
    End Class
End Namespace
