' Wraps variable type sections as combo box items and pairs each with an editor presenter.
' FromVariableType maps a loaded section to its presenter by the section's runtime type.
' AllVariableTypes builds a fresh set of choices for a new variable. Equality by section type lets
' a loaded presenter match one of those choices. The generic layers add typed access to the
' section and, for editors, a help command named after the section type.
Imports SolbeLia.Interfaces.Application
Imports System.Collections.Generic
Imports SolbeLia.Library.Presenters

Public MustInherit Class VariableTypePresenter
    Inherits ComboBoxItem

    Private _type As ObveVik.VariableTypeSection

    Protected Sub New(serviceContainer As IServiceContainer, localizationPath As String, type As ObveVik.VariableTypeSection)
        ' The generic subclass passes the section type's name as localizationPath, so
        ' TextVariableTypeSection reads the key ending in VariableTypes.TextVariableTypeSection.
        MyBase.New(serviceContainer, $"Modes.ProfileEditorMode.ProfileSections.ByType.VariablesSection.VariableTypes.{localizationPath}")
        _type = type
    End Sub
    Friend Shared Function FromVariableType(serviceContainer As IServiceContainer, type As ObveVik.VariableTypeSection) As VariableTypePresenter
        ' Cases compare exact runtime types, so a class derived from a listed section type falls
        ' to Case Else and throws ArgumentException.
        Select Case type.GetType()
            Case GetType(ObveVik.TextVariableTypeSection)
                Return New TextVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.LabelVariableTypeSection)
                Return New LabelVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.ImageVariableTypeSection)
                Return New ImageVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.ListVariableTypeSection)
                Return New ListVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.ToggleVariableTypeSection)
                Return New ToggleVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.DateVariableTypeSection)
                Return New DateVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.UserVariableTypeSection)
                Return New UserVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.NumberSequenceVariableTypeSection)
                Return New NumberSequenceVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.DimensionLinkVariableTypeSection)
                Return New DimensionLinkVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.MaterialVariableTypeSection)
                Return New MaterialVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.ColorVariableTypeSection)
                Return New ColorVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.MaterialVariableTypeSection)
                Return New MaterialVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.FormatVariableTypeSection)
                Return New FormatVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.SelectorVariableTypeSection)
                Return New SelectorVariableTypePresenter(serviceContainer, type)
            Case GetType(ObveVik.CommandVariableTypeSection)
                Return New CommandVariableTypePresenter(serviceContainer, type)
            Case Else
                Throw New ArgumentException($"Invalid variable type: {type.GetType.Name}")
        End Select
    End Function
    ''' <summary>
    ''' Each read builds new presenters around new sections, so callers get separate instances every
    ''' time. The list leaves out the user, material and color types, which FromVariableType still
    ''' maps.
    ''' </summary>
    Public Shared ReadOnly Property AllVariableTypes(s As VariableSectionPresenter) As IEnumerable(Of VariableTypePresenter)
        Get
            Return New List(Of VariableTypePresenter) From {
                New TextVariableTypePresenter(s),
                New LabelVariableTypePresenter(s),
                New ImageVariableTypePresenter(s),
                New ListVariableTypePresenter(s),
                New ToggleVariableTypePresenter(s),
                New DateVariableTypePresenter(s),
                New NumberSequenceVariableTypePresenter(s),
                New DimensionLinkVariableTypePresenter(s),
                New FormatVariableTypePresenter(s),
                New SelectorVariableTypePresenter(s),
                New CommandVariableTypePresenter(s)
                }
        End Get
    End Property

    Friend ReadOnly Property VariableType As ObveVik.VariableTypeSection
        Get
            Return _type
        End Get
    End Property

    ''' <summary>
    ''' Two presenters are equal when their sections have the same runtime type, whatever the
    ''' sections hold. A presenter for a loaded section therefore equals the matching entry of
    ''' AllVariableTypes.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other = TryCast(obj, VariableTypePresenter)
        If other Is Nothing Then Return False
        Return other.VariableType.GetType() Is Me.VariableType.GetType()
    End Function
    ''' <summary>
    ''' Hashes the same value Equals compares, so equal presenters give equal hash codes.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.VariableType.GetType().GetHashCode
    End Function
End Class
Public MustInherit Class VariableTypePresenter(Of T As ObveVik.VariableTypeSection)
    Inherits VariableTypePresenter

    Protected Sub New(serviceContainer As IServiceContainer, type As T)
        MyBase.New(serviceContainer, GetType(T).Name, type)
    End Sub
    ''' <summary>
    ''' Shadows rather than overrides, so a call through a VariableTypePresenter reference still
    ''' returns the untyped section.
    ''' </summary>
    Friend Shadows ReadOnly Property VariableType As T
        Get
            ' The constructor only accepts a T, so this cast holds.
            Return DirectCast(MyBase.VariableType, T)
        End Get
    End Property
End Class
Public MustInherit Class VariableTypeEditorPresenter
    Inherits EditorDetailsPresenter(Of VariableEditorPresenter)

    Private _type As VariableTypePresenter
    Protected Sub New(variableType As VariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(parent)
        _type = variableType
        ' RevertChanges runs inside the base constructor, before any derived constructor body.
        ' Overrides therefore see derived fields not yet assigned; for example, the generic
        ' subclass's help command is still Nothing at that point.
        Call RevertChanges()
    End Sub
    Friend ReadOnly Property VariableTypePresenter As VariableTypePresenter
        Get
            Return _type
        End Get
    End Property

End Class
Public MustInherit Class VariableTypeEditorPresenter(Of T As ObveVik.VariableTypeSection)
    Inherits VariableTypeEditorPresenter

    Private _showHelpCommand As ShowHelpTopicCommand

    Protected Sub New(variabletype As VariableTypePresenter(Of T), parent As VariableEditorPresenter)
        MyBase.New(variabletype, parent)
        ' For example, TextVariableTypeSection gives textvariabletypesection.htm.
        Dim helpFileName As String = $"{GetType(T).Name.ToLower}.htm"
        _showHelpCommand = New ShowHelpTopicCommand(ServiceContainer, helpFileName, "Settings")
    End Sub
    Public ReadOnly Property ShowHelpCommand As ShowHelpTopicCommand
        Get
            Return _showHelpCommand
        End Get
    End Property
    ''' <summary>
    ''' Overloads hides the base property by name. The cast holds because the constructor only takes
    ''' a VariableTypePresenter(Of T).
    ''' </summary>
    Friend Overloads ReadOnly Property VariableTypePresenter As VariableTypePresenter(Of T)
        Get
            Return CType(MyBase.VariableTypePresenter, VariableTypePresenter(Of T))
        End Get
    End Property
    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
    End Sub
    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()
    End Sub
    Private Sub OnDefaultVariableChanges()
        Call UserMadeChanges()
    End Sub
End Class
