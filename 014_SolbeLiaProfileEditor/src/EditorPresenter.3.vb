' Presents one profile section that references the edited item, with a header naming that section
' and a navigation command. GotoSection selects the section in the editor. It casts the service
' container to Application and the active mode to ProfileEditorMode, so it throws when a mode of
' another type is active.
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Partial Public Class EditorPresenter
    Inherits PresenterBase

    Partial Public Class ExternalReferencePresenter
        Inherits PresenterBase

        Public ReadOnly Property ReferencingSection As ProfileSection
            Get
                Return _referencingSection
            End Get
        End Property

        Public ReadOnly Property GotoSectionCommand As SimpleCommand
            Get
                Return _goToCommand
            End Get
        End Property

        Public ReadOnly Property Header As String
            Get
                ' Formats as "(TypeName) DisplayName". It throws once Dispose has cleared the
                ' section.
                Return String.Format("({0}) {1}", _referencingSection.TypeName, _referencingSection.DisplayName)
            End Get
        End Property

        Private Sub GotoSection()
            Dim app = CType(Me.ServiceContainer, Application)
            Dim modePresenter = CType(app.ActiveMode, ProfileEditorMode).Presenter
            modePresenter.TrySetSelectedProfileSection(_referencingSection)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            ' Cleared after base disposal so the presenter stops holding the section.
            _referencingSection = Nothing
        End Sub

    End Class

End Class
