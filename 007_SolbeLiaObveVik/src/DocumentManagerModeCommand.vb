' Exposes its presenter typed as a document manager presenter and holds a Boolean flag, false
' until a caller sets it.
Namespace SolbeLia.ObveVik
Public Class DocumentManagerModeCommand
    Inherits ModePresenterCommand

#Region "Constructors"
    Public Sub New(ByVal presenter As ModePresenterBase)
        MyBase.New(presenter)
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property DocumentManagerModePresenter As DocumentManagerModePresenter
        Get
            ' CType throws InvalidCastException when the presenter given to the constructor is not
            ' a DocumentManagerModePresenter, and returns Nothing when that presenter is Nothing.
            Return CType(ModePresenter, DocumentManagerModePresenter)
        End Get
    End Property

    Private _exitToHomeMode As Boolean = False

    Public Property ExitToHomeMode As Boolean
        Get
            Return _exitToHomeMode
        End Get
        Set(value As Boolean)
            _exitToHomeMode = value
        End Set
    End Property
#End Region

End Class
End Namespace
