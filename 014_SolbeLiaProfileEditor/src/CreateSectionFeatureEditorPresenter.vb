' Edits a create-section feature and, when the feature wraps an inner section, also hosts an
' editor for that inner section. On activation the inner section presenter is built through the
' SectionPresenterFactory service, and its editor is created and activated. Commits from either
' this editor or the inner one refresh the section header. Disposal tears down the inner editor
' and its section presenter before the base class is disposed.
Imports SolbeLia.ObveVik

Public Class CreateSectionFeatureEditorPresenter
    Inherits GenericEditorPresenter(Of CreateSectionFeatureSectionPresenter)

    Friend Sub New(section As CreateSectionFeatureSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Public ReadOnly Property NameGroupboxHeader As String
        Get
            Return String.Format("Create {0} Feature", SectionPresenter.Section.SectionTypeName)
        End Get
    End Property

    Private WithEvents _innerEditor As EditorPresenter

    Public ReadOnly Property InnerEditor As EditorPresenter
        Get
            Return _innerEditor
        End Get
    End Property

    Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
        ' The Target editor is hidden when it offers no values to choose from; every other
        ' property follows the base rule.
        If editor.Property.PropertyInfo.Name = "Target" AndAlso editor.Property.PotentialValues.Count = 0 Then
            Return False
        Else
            Return MyBase.IncludeEditor(editor)
        End If
    End Function

    Friend Overrides Sub Activated()
        MyBase.Activated()

        ' The inner editor is built only when the feature is not suppressed and its inner
        ' section exists and is not an ActivitySection. If the factory returns Nothing,
        ' InnerEditor stays Nothing.
        If Not SectionPresenter.Section.IsSuppressed Then
            Dim s As XmlElementSectionBase = SectionPresenter.Section.Section
            If Not s Is Nothing AndAlso Not TypeOf s Is ActivitySection Then
                Dim p As ProfileSectionPresenter = ServiceContainer.GetService(Of SectionPresenterFactory)().Create(ProfileEditorModePresenter, s)
                If p IsNot Nothing Then
                    _innerEditor = p.CreateEditor(EditorClosed, False)
                    _innerEditor.Activated()
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        SectionPresenter.UpdateHeader()
    End Sub

    ''' <summary>
    ''' Commits made in the inner editor can also change the header, so it is refreshed here as well
    ''' as in CommitChanges.
    ''' </summary>
    Private Sub _innerEditor_Committed(sender As Object, e As EventArgs) Handles _innerEditor.Committed
        SectionPresenter.UpdateHeader()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If Not _innerEditor Is Nothing Then
            ' The factory built this section presenter in Activated, so this editor disposes it as
            ' well; assigning Nothing afterwards unhooks the Committed handler.
            _innerEditor.SectionPresenter.Dispose()
            _innerEditor.Dispose()
            _innerEditor = Nothing
        End If

        MyBase.Dispose(disposing)
    End Sub
End Class
