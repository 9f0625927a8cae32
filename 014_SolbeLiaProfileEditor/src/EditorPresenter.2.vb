' ExternalReferencePresenter stands for one profile section that refers to the section being
' edited. It shows that section as a header and offers a command to jump to it. The jump goes
' through the application's active profile editor mode, whose presenter is asked to select the
' referencing section. Disposal drops the section reference once the base presenter has been
' disposed.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Public Class EditorPresenter
    Inherits PresenterBase

    Partial Public Class ExternalReferencePresenter
        Inherits PresenterBase

        Public ReadOnly Property ReferencingSection As ProfileSection
            Get
                Return Me._referencingSection
            End Get
        End Property

        Public ReadOnly Property GotoSectionCommand As SimpleCommand
            Get
                Return Me._goToCommand
            End Get
        End Property

        Public ReadOnly Property Header As String
            Get
                ' For example, a section with TypeName "Query" and DisplayName "Orders" gives the
                ' header "(Query) Orders".
                Return $"({Me._referencingSection.TypeName}) {Me._referencingSection.DisplayName}"
            End Get
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)

            MyBase.Dispose(disposing)

            Me._referencingSection = Nothing

        End Sub


        Private Sub GotoSection()

            ' Both casts throw InvalidCastException if the service container is not the
            ' Application or if the active mode is not a ProfileEditorMode.
            Dim app As Application = DirectCast(Me.ServiceContainer, Application)
            Dim editorMode As ProfileEditorMode = DirectCast(app.ActiveMode, ProfileEditorMode)
            Dim editorPresenter As ProfileEditorModePresenter = editorMode.Presenter

            editorPresenter.TrySetSelectedProfileSection(Me._referencingSection)

        End Sub

    End Class

End Class
