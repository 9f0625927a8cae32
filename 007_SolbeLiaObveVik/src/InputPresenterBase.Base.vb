
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of InputPresenterBase.
    ''' </summary>
    Public MustInherit Class InputPresenterBase
        Inherits UserInterfaceElementPresenter

        Private ReadOnly _section As VariableInputSection
        Private ReadOnly _variableProxy As VariableProxy
        Private ReadOnly _keepUnchangedByUser As Boolean

        Protected Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection, keepUnchangedByUser As Boolean)
            MyBase.New(parent)
            _section = section
            _keepUnchangedByUser = keepUnchangedByUser
        End Sub

        Protected Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter)
            _variableProxy = variable
            _keepUnchangedByUser = keepUnchangedByUser
        End Sub

        Public Overridable ReadOnly Property ToolTip As String
            Get
                Return Nothing
            End Get
        End Property
    End Class

End Namespace
