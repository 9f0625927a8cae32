' Command bound to a mode presenter: the base receives the presenter's mode, and the presenter is
' kept so code in the assembly can reach it through ModePresenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Namespace SolbeLia.ObveVik
    Public Class ModePresenterCommand
        Inherits ModeCommandPresenterBase

#Region "Fields"

        Private _modePresenter As ModePresenterBase

#End Region

#Region "Constructors"

        Public Sub New(presenter As ModePresenterBase)
            MyBase.New(presenter.Mode)
            Me._modePresenter = presenter
        End Sub

#End Region

        Friend ReadOnly Property ModePresenter() As ModePresenterBase
            Get
                Return Me._modePresenter
            End Get
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            ' After disposal ModePresenter returns Nothing, so callers must not use it then.
            Me._modePresenter = Nothing
        End Sub

    End Class
End Namespace
