Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Edits a dimension link variable: the dimensions, texts and values it is made of, and the
    ''' preview of the linked text.
    ''' </summary>
    Public Class DimensionLinkPresenter
        Inherits SolbeLia.Library.PresenterBase

        Private ReadOnly _documentManagerModePresenter As DocumentManagerModePresenter

        Public Sub New(documentManagerModePresenter As DocumentManagerModePresenter)
            MyBase.New(documentManagerModePresenter.ServiceContainer)
            _documentManagerModePresenter = documentManagerModePresenter
        End Sub

        Public ReadOnly Property DocumentManagerModePresenter As DocumentManagerModePresenter
            Get
                Return _documentManagerModePresenter
            End Get
        End Property

    End Class

End Namespace
