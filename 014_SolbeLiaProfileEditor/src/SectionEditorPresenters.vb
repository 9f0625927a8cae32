Imports SolbeLia.ObveVik

''' <summary>
''' The editor of the profile's modes section.
''' </summary>
Public Class ModesEditorPresenter
    Inherits GenericEditorPresenter(Of ModesSectionPresenter)

    Friend Sub New(section As ModesSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub
End Class

''' <summary>
''' A value of a multiple-choice property as a list shows it.
''' </summary>
Public Class MultiSelectionValueItem
    Public Property DisplayName As String
    Public Property ToolTip As String
    Public Property Value As Object
End Class

''' <summary>
''' The vault root part of a file name definition.
''' </summary>
Public Class VaultRootPresenter
    Inherits DefinitionElementPresenter(Of VaultRootSection)

    Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)
        Me.New(editor, New VaultRootSection())
    End Sub

    Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, p As VaultRootSection)
        MyBase.New(editor, p)
        DisplayName = "{Vault Root}"
    End Sub
End Class

''' <summary>
''' A fixed text part of a dimension link type.
''' </summary>
Public Class DimensionTextPresenter
    Inherits DimensionTypePartPresenter

    Public Sub New(ByVal dimensionText As DimensionTextSection, ByVal parent As DimensionLinkTypeEditorPresenter)
        MyBase.New(parent, dimensionText)
    End Sub

    Public ReadOnly Property DimensionText As DimensionTextSection
        Get
            Return DirectCast(Me.DimensionTypePart, DimensionTextSection)
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return DimensionText.Value
        End Get
    End Property
End Class
