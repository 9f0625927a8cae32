Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A fixed text of a dimension link.
    ''' </summary>
    Public Class DimensionTextPresenter
        Inherits SolbeLia.Library.PresenterBase

        Public Sub New(parent As DimensionLinkPresenter)
            MyBase.New(parent.ServiceContainer)
        End Sub

    End Class

End Namespace
