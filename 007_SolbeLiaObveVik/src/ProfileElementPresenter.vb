' Gives profile element presenters a strongly typed view of their definition: both constructors
' pass a T section to the non-generic base, and the shadowing Definition property casts it back to
' T.
Namespace SolbeLia.ObveVik
Public MustInherit Class ProfileElementPresenter(Of T As UserInterfaceElementSection)
    Inherits ProfileElementPresenter

    Protected Sub New(parent As UserInterfaceElementPresenter, definition As T)
        MyBase.New(parent, definition)
    End Sub

    Protected Sub New(documentManagerPresenter As DocumentManagerModePresenter, definition As T)
        MyBase.New(documentManagerPresenter, definition)
    End Sub

    Friend ReadOnly Shadows Property Definition As T
        Get
            Return DirectCast(MyBase.Definition, T)
        End Get
    End Property

End Class
End Namespace
