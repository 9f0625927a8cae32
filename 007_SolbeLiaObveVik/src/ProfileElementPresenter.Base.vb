Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A user-interface element the profile defines: the presenter of one section of the mode's
    ''' user interface.
    ''' </summary>
    Public MustInherit Class ProfileElementPresenter
        Inherits UserInterfaceElementPresenter

        Private ReadOnly _definition As UserInterfaceElementSection

        Protected Sub New(parent As UserInterfaceElementPresenter, definition As UserInterfaceElementSection)
            MyBase.New(parent)
            _definition = definition
        End Sub

        Protected Sub New(documentManagerPresenter As DocumentManagerModePresenter, definition As UserInterfaceElementSection)
            MyBase.New(documentManagerPresenter)
            _definition = definition
        End Sub

        Friend ReadOnly Property Definition As UserInterfaceElementSection
            Get
                Return _definition
            End Get
        End Property

        Public Overrides ReadOnly Property Id As String
            Get
                Return If(_definition Is Nothing, String.Empty, _definition.Id)
            End Get
        End Property

        ''' <summary>
        ''' The editor of the input's variable (the one its variable type makes), in a container;
        ''' Nothing when the selection has no such variable.
        ''' </summary>
        Protected Function CreateEditorContainer(section As VariableInputSection) As EditorContainerPresenter
            Dim proxy = DocumentManagerModePresenter.GetVariable(section.Variable)
            If proxy Is Nothing OrElse proxy.VariableType Is Nothing Then Return Nothing
            Dim editor = proxy.VariableType.CreateEditorPresenter(DocumentManagerModePresenter.Mode)
            If editor Is Nothing Then Return Nothing
            Return New EditorContainerPresenter(DocumentManagerModePresenter, editor)
        End Function

    End Class

End Namespace
