Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The preview of the text a dimension link gives.
    ''' </summary>
    Public Class DimensionPreviewPresenter
        Inherits SolbeLia.Library.PresenterBase

        Public Sub New(parent As DimensionLinkPresenter)
            MyBase.New(parent.ServiceContainer)
        End Sub

    End Class

End Namespace
