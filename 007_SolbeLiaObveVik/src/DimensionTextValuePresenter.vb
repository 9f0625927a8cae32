Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A text value of a dimension link.
    ''' </summary>
    Public Class DimensionTextValuePresenter
        Inherits SolbeLia.Library.PresenterBase

        Public Sub New(parent As DimensionLinkPresenter)
            MyBase.New(parent.ServiceContainer)
        End Sub

    End Class

End Namespace
