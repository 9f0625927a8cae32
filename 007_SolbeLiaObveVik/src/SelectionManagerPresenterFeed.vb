' Abstract feed base that passes its message and source object straight to FeedBase.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Public MustInherit Class SelectionManagerPresenterFeed
    Inherits FeedBase

#Region "Constructors"
    Protected Sub New(ByVal message As String, ByVal source As Object)
        MyBase.New(message, source)
    End Sub
#End Region

End Class
End Namespace
