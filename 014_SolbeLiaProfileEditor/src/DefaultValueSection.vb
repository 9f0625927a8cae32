' Edits the default value of profile sections. A section presenter creates an editor presenter,
' which keeps one chosen default-value-type presenter and a matching type editor. RevertChanges
' loads the section's Type into that pair, both at construction and on revert. CommitChanges
' writes it back, so the section changes only on commit. The type presenters wrap one value object
' each and map value objects to presenters by exact runtime type. Each type editor keeps its own
' copy of ApplyWhenEmpty and of its fields, and passes user edits up to the parent editor.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports SolbeLia.ObveVik
Imports System.ComponentModel

''' <summary>
''' Generic base restricted to DefaultValueBaseSection; it adds nothing to ProfileSectionPresenter
''' apart from that type constraint.
''' </summary>
Public Class DefaultValueSectionPresenter(Of T As DefaultValueBaseSection)
    Inherits ProfileSectionPresenter(Of T)

    Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As T)
        MyBase.New(serviceContainer, section)
    End Sub

End Class

Public Class VariableDefaultValueSectionPresenter
    Inherits DefaultValueSectionPresenter(Of VariableDefaultValueSection)

    Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As VariableDefaultValueSection)
        MyBase.New(serviceContainer, section)
    End Sub
    ''' <summary>
    ''' hideAdvancedSettings is ignored, and every call builds a new editor, which loads the section
    ''' state in its own constructor.
    ''' </summary>
    Public Overrides Function CreateEditor(editorClosed As ObveVik.EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New VariableDefaultValueSectionEditorPresenter(Me, editorClosed)
    End Function

    ''' <summary>
    ''' The header follows the section's DisplayName, read at the moment this runs.
    ''' </summary>
    Friend Overrides Sub UpdateHeader()
        MyBase.Header = Section.DisplayName
    End Sub
End Class
''' <summary>
''' Holds the chosen default-value type as a presenter and its editor as a pair, and keeps the two
''' in step whenever either changes.
''' </summary>
Public Class VariableDefaultValueSectionEditorPresenter
    Inherits GenericEditorPresenter(Of VariableDefaultValueSectionPresenter)

    Private _helpCommand As ShowHelpTopicCommand
    ''' <summary>
    ''' Built once per editor, and every choice wraps a new value object. Picking one leaves the
    ''' section's Type unchanged until CommitChanges.
    ''' </summary>
    Private _defaultValueTypes As IEnumerable(Of DefaultValueTypePresenter)
    Private _defaultValuePresenter As DefaultValueTypePresenter
    Private _defaultValueEditor As DefaultValueTypeEditorPresenter

    Friend Sub New(section As VariableDefaultValueSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
        MyBase.New(section, editorClosed)
        _defaultValueTypes = DefaultValueTypePresenter.GetDefaultValueTypes(SectionPresenter.ServiceContainer, SectionPresenter.Section)

        Dim helpFile As String = "variabledefaultvaluesection.htm"
        ' The empty third argument differs from the classification editor, which passes
        ' "DefaultValue" for the same parameter.
        _helpCommand = New ShowHelpTopicCommand(ServiceContainer, helpFile, String.Empty)

        ' Loads the section's current type into the presenter and editor. With no presenter yet,
        ' the type check in RevertChanges differs unless the section has no type, so both are built.
        RevertChanges()
    End Sub

    Public ReadOnly Property HelpCommand As ShowHelpTopicCommand
        Get
            Return _helpCommand
        End Get
    End Property

    Public ReadOnly Property DefaultValueTypes As IEnumerable(Of DefaultValueTypePresenter)
        Get
            Return _defaultValueTypes
        End Get
    End Property

    ''' <summary>
    ''' The setter compares by reference, not by the overridden Equals. Choosing a list item of the
    ''' same kind as the current presenter therefore still replaces it, because the list items are
    ''' never the instance built by RevertChanges.
    ''' </summary>
    Public Property DefaultValuePresenter As DefaultValueTypePresenter
        Get
            Return _defaultValuePresenter
        End Get
        Set(value As DefaultValueTypePresenter)
            If _defaultValuePresenter IsNot value Then
                _defaultValuePresenter = value
                If _defaultValuePresenter Is Nothing Then
                    _defaultValueEditor = Nothing
                Else
                    ' A new editor is built for every change of presenter, with Me as parent, so
                    ' its edits reach UserMadeChanges on this editor.
                    _defaultValueEditor = _defaultValuePresenter.CreatePresenter(Me)
                End If
                ' This marks the editor as changed. RevertChanges rebuilds the same pair without
                ' calling it, so a revert does not leave the editor dirty.
                UserMadeChanges()
                OnPropertyChanged(NameOf(DefaultValuePresenter))
                OnPropertyChanged(NameOf(DefaultValueEditor))
            End If
        End Set
    End Property

    Public ReadOnly Property DefaultValueEditor As DefaultValueTypeEditorPresenter
        Get
            Return _defaultValueEditor
        End Get
    End Property

    ''' <summary>
    ''' The type editor writes its fields into the value object held by the chosen presenter first.
    ''' That object is then assigned as the section's Type.
    ''' </summary>
    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()

        If _defaultValueEditor IsNot Nothing Then
            _defaultValueEditor.CommitChanges()
        End If
        If _defaultValuePresenter Is Nothing Then
            SectionPresenter.Section.Type = Nothing
        Else
            SectionPresenter.Section.Type = _defaultValuePresenter.DefaultValueType
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the presenter and editor only when the section's value differs from the one held,
    ''' then reloads the editor's fields from that value.
    ''' </summary>
    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()

        ' A null section Type gives a null runtime type. With no presenter the other side is also
        ' null, so the first clause is false. Example: Type is TextDefaultValue and the presenter
        ' wraps GuidDefaultValue, so the types differ and the pair is rebuilt.
        Dim typePresenterType As Type = If(SectionPresenter.Section.Type Is Nothing, Nothing, SectionPresenter.Section.Type.GetType())
        Dim defaultValueType As Type = Nothing
        If _defaultValuePresenter IsNot Nothing Then
            defaultValueType = _defaultValuePresenter.DefaultValueType.GetType()
        End If

        ' Runtime types and the wrapped object are compared. When the section still holds the same
        ' value object, the existing presenter and editor are kept and only the editor reloads its fields.
        If typePresenterType IsNot defaultValueType OrElse (_defaultValuePresenter IsNot Nothing AndAlso _defaultValuePresenter.DefaultValueType IsNot SectionPresenter.Section.Type) Then
            ' FromDefaultValueType returns Nothing for a null Type or an unmapped runtime type,
            ' and the editor is then cleared too.
            _defaultValuePresenter = DefaultValueTypePresenter.FromDefaultValueType(ServiceContainer, SectionPresenter.Section.Type)
            If _defaultValuePresenter Is Nothing Then
                _defaultValueEditor = Nothing
            Else
                _defaultValueEditor = _defaultValuePresenter.CreatePresenter(Me)
            End If
            OnPropertyChanged(NameOf(DefaultValuePresenter))
            OnPropertyChanged(NameOf(DefaultValueEditor))
        End If
        ' The editor reloads ApplyWhenEmpty and its own fields from the value object. A newly
        ' built editor has only its field defaults until this call.
        If _defaultValueEditor IsNot Nothing Then
            _defaultValueEditor.RevertChanges()
        End If
    End Sub
End Class

Public Class ClassificationDefaultValueSectionPresenter
    Inherits DefaultValueSectionPresenter(Of ClassificationDefaultValueSection)

    Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As ClassificationDefaultValueSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function CreateEditor(editorClosed As ObveVik.EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New ClassificationDefaultValueSectionEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()
        MyBase.Header = Section.DisplayName
    End Sub

    ''' <summary>
    ''' Adds errors to the base result and never removes any. TryCast also matches types derived
    ''' from the checked ones. Example: a DateDefaultValue with an empty Format gives
    ''' DateFormatNotSetError. With Format "dd" that check passes.
    ''' </summary>
    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim result As ValidationResultPresenter = MyBase.DoValidate()

        ' A section with no Variable reports an error, whatever default-value type it holds.
        If Section.Variable Is Nothing Then
            result.TryAddError(New ReferencedVariableNotSelectedError(ServiceContainer))
        End If
        Dim analyzeTextbox As TextDefaultValue = TryCast(Section.Type, TextDefaultValue)
        If analyzeTextbox IsNot Nothing AndAlso String.IsNullOrEmpty(analyzeTextbox.Value) Then
            result.TryAddError(New ValueNotDefinedError(ServiceContainer))
        End If

        Dim analyzeDate As DateDefaultValue = TryCast(Section.Type, DateDefaultValue)
        If analyzeDate IsNot Nothing AndAlso String.isNullOrEmpty(analyzeDate.Format) Then
            result.TryAddError(New DateFormatNotSetError(ServiceContainer))
        End If

        Dim analyzeExpression As DocumentExpressionDefaultValue = TryCast(Section.Type, DocumentExpressionDefaultValue)
        If analyzeExpression IsNot Nothing AndAlso String.IsNullOrEmpty(analyzeExpression.Value) Then
            result.TryAddError(New PropertyNotSetError(ServiceContainer))
        End If

        Return result
    End Function
End Class
''' <summary>
''' Works like the variable editor, with three differences: the help topic carries the
''' "DefaultValue" argument, some property rows are hidden, and the commit order is reversed.
''' </summary>
Public Class ClassificationDefaultValueSectionEditorPresenter
    Inherits GenericEditorPresenter(Of ClassificationDefaultValueSectionPresenter)

    Private _helpCommand As ShowHelpTopicCommand
    Private _defaultValueTypes As IEnumerable(Of DefaultValueTypePresenter)
    Private _defaultValuePresenter As DefaultValueTypePresenter
    Private _defaultValueEditor As DefaultValueTypeEditorPresenter

    Friend Sub New(section As ClassificationDefaultValueSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
        MyBase.New(section, editorClosed)
        _defaultValueTypes = DefaultValueTypePresenter.GetDefaultValueTypes(SectionPresenter.ServiceContainer, SectionPresenter.Section)

        Dim helpFile As String = "classificationdefaultvaluesection.htm"
        _helpCommand = New ShowHelpTopicCommand(ServiceContainer, helpFile, "DefaultValue")

        RevertChanges()
    End Sub

    Public ReadOnly Property HelpCommand As ShowHelpTopicCommand
        Get
            Return _helpCommand
        End Get
    End Property

    Public ReadOnly Property DefaultValueTypes As IEnumerable(Of DefaultValueTypePresenter)
        Get
            Return _defaultValueTypes
        End Get
    End Property

    Public Property DefaultValuePresenter As DefaultValueTypePresenter
        Get
            Return _defaultValuePresenter
        End Get
        Set(value As DefaultValueTypePresenter)
            If _defaultValuePresenter IsNot value Then
                _defaultValuePresenter = value
                If _defaultValuePresenter Is Nothing Then
                    _defaultValueEditor = Nothing
                Else
                    _defaultValueEditor = _defaultValuePresenter.CreatePresenter(Me)
                End If
                UserMadeChanges()
                OnPropertyChanged(NameOf(DefaultValuePresenter))
                OnPropertyChanged(NameOf(DefaultValueEditor))
            End If
        End Set
    End Property

    Public ReadOnly Property DefaultValueEditor As DefaultValueTypeEditorPresenter
        Get
            Return _defaultValueEditor
        End Get
    End Property

    ''' <summary>
    ''' Hides the ClassificationVariable row while its editor's value is empty. It hides the
    ''' Variable row once the section has a ClassificationVariable. Example: with
    ''' ClassificationVariable set, Variable is hidden and ClassificationVariable shows only if its
    ''' editor holds text. Every other row is decided by the base class.
    ''' </summary>
    Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
        If editor.Property.PropertyInfo.Name = NameOf(ClassificationDefaultValueSection.ClassificationVariable) AndAlso _
           String.IsNullOrEmpty(editor.Value) Then

            Return False
        ElseIf editor.Property.PropertyInfo.Name = NameOf(ClassificationDefaultValueSection.Variable) AndAlso _
                SectionPresenter.Section.ClassificationVariable IsNot Nothing Then
            Return False
        End If

        Return MyBase.IncludeEditor(editor)
    End Function

    ''' <summary>
    ''' Here the presenter's value object is assigned to Type before the type editor writes its
    ''' fields into that same object. The variable editor does these two steps in the opposite
    ''' order.
    ''' </summary>
    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()

        If _defaultValuePresenter Is Nothing Then
            SectionPresenter.Section.Type = Nothing
        Else
            SectionPresenter.Section.Type = _defaultValuePresenter.DefaultValueType
        End If
        If _defaultValueEditor IsNot Nothing Then
            _defaultValueEditor.CommitChanges()
        End If

    End Sub

    ''' <summary>
    ''' Same comparison as the variable editor. The pair is rebuilt on a change of runtime type or
    ''' of value object, and events are raised without marking the editor dirty.
    ''' </summary>
    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()

        Dim typePresenterType As Type = If(SectionPresenter.Section.Type Is Nothing, Nothing, SectionPresenter.Section.Type.GetType())
        Dim defaultValueType As Type = Nothing
        If _defaultValuePresenter IsNot Nothing Then
            defaultValueType = _defaultValuePresenter.DefaultValueType.GetType()
        End If
        If typePresenterType IsNot defaultValueType OrElse (_defaultValuePresenter IsNot Nothing AndAlso _defaultValuePresenter.DefaultValueType IsNot SectionPresenter.Section.Type) Then
            _defaultValuePresenter = DefaultValueTypePresenter.FromDefaultValueType(ServiceContainer, SectionPresenter.Section.Type)
            If _defaultValuePresenter Is Nothing Then
                _defaultValueEditor = Nothing
            Else
                _defaultValueEditor = _defaultValuePresenter.CreatePresenter(Me)
            End If
            OnPropertyChanged(NameOf(DefaultValuePresenter))
            OnPropertyChanged(NameOf(DefaultValueEditor))
        End If
        If _defaultValueEditor IsNot Nothing Then
            _defaultValueEditor.RevertChanges()
        End If
    End Sub
End Class


#Region "Default value type presenters"

''' <summary>
''' Combo-box item that wraps one default-value object. Its localization key comes from a fixed
''' prefix followed by the name the subclass passes in.
''' </summary>
Public MustInherit Class DefaultValueTypePresenter
    Inherits ComboBoxItem

    Private _defaultValueType As DefaultValueType

    Protected Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, localizationPath As String, type As ObveVik.DefaultValueType)
        ' Example: the generic subclass passes its type name, so TextDefaultValue gives the key
        ' "…DefaultValueTypes.TextDefaultValue".
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.VariablesSection.DefaultValueTypes." & localizationPath)
        _defaultValueType = type
    End Sub

    Friend ReadOnly Property DefaultValueType As DefaultValueType
        Get
            Return _defaultValueType
        End Get
    End Property

    ''' <summary>
    ''' Matches the exact runtime type with Is, so a subclass of one of the seven listed types falls
    ''' through and returns Nothing.
    ''' </summary>
    Public Shared Function FromDefaultValueType(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, valueType As DefaultValueType) As DefaultValueTypePresenter
        If valueType Is Nothing Then
            Return Nothing
        End If

        Dim type As Type = valueType.GetType()
        If type Is GetType(NoneDefaultValue) Then
            Return New NoneDefaultValuePresenter(serviceContainer, DirectCast(valueType, NoneDefaultValue))
        ElseIf type Is GetType(TextDefaultValue) Then
            Return New TextDefaultValuePresenter(serviceContainer, DirectCast(valueType, TextDefaultValue))
        ElseIf type Is GetType(GuidDefaultValue) Then
            Return New GuidDefaultValuePresenter(serviceContainer, DirectCast(valueType, GuidDefaultValue))
        ElseIf type Is GetType(DateDefaultValue) Then
            Return New DateDefaultValuePresenter(serviceContainer, DirectCast(valueType, DateDefaultValue))
        ElseIf type Is GetType(UserNameDefaultValue) Then
            Return New UserNameDefaultValuePresenter(serviceContainer, DirectCast(valueType, UserNameDefaultValue))
        ElseIf type Is GetType(NumberSequenceDefaultValue) Then
            Return New NumberSequenceDefaultValuePresenter(serviceContainer, DirectCast(valueType, NumberSequenceDefaultValue))
        ElseIf type Is GetType(DocumentExpressionDefaultValue) Then
            Return New DocumentExpressionDefaultValuePresenter(serviceContainer, DirectCast(valueType, DocumentExpressionDefaultValue))
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds new presenters and new value objects, bound to the section, on every call. Callers
    ''' get new instances, never ones shared with other editors.
    ''' </summary>
    Public Shared Function GetDefaultValueTypes(sc As Global.SolbeLia.Interfaces.Application.IServiceContainer, s As DefaultValueBaseSection) As IEnumerable(Of DefaultValueTypePresenter)
        ' Dit is de volgorde waarop in de interface de defaultvalues worden getoont:

        Return {New NoneDefaultValuePresenter(sc, s),
                New TextDefaultValuePresenter(sc, s),
                New GuidDefaultValuePresenter(sc, s),
                New DateDefaultValuePresenter(sc, s),
                New UserNameDefaultValuePresenter(sc, s),
                New NumberSequenceDefaultValuePresenter(sc, s),
                New DocumentExpressionDefaultValuePresenter(sc, s)}
    End Function

    ''' <summary>
    ''' Two presenters are equal when their wrapped values have the same runtime type, even if the
    ''' values themselves differ. This lets a list item stand for the current presenter.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim presenter As DefaultValueTypePresenter = TryCast(obj, DefaultValueTypePresenter)
        If presenter Is Nothing Then
            Return False
        Else
            Return presenter.DefaultValueType.GetType() Is DefaultValueType.GetType()
        End If
    End Function
End Class

''' <summary>
''' Adds access to the wrapped value as T. Because the property is declared Shadows, code holding
''' the base type still gets the untyped property.
''' </summary>
Public MustInherit Class DefaultValueTypePresenter(Of T As DefaultValueType)
    Inherits DefaultValueTypePresenter

    Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As T)
        MyBase.New(serviceContainer, GetType(T).Name, type)
    End Sub

    Friend Shadows ReadOnly Property DefaultValueType As T
        Get
            Return DirectCast(MyBase.DefaultValueType, T)
        End Get
    End Property

End Class

''' <summary>
''' Keeps an editable copy of ApplyWhenEmpty. CommitChanges and RevertChanges copy it to and from
''' the value object held by the type presenter.
''' </summary>
Public MustInherit Class DefaultValueTypeEditorPresenter
    Inherits PresenterBase

    ''' <summary>
    ''' Until RevertChanges runs, a new editor reports True whatever the value object holds.
    ''' </summary>
    Private _applyWhenEmpty As Boolean = True
    Private _parent As EditorPresenter
    Private _type As DefaultValueTypePresenter

    ' Properties are bindable for WPF. Note that M-A-model is too dificult to follow for
    ' this type because management of lifetime of M-objects is nearly impossible. 
    ' Editors and editor models are recreated too often, which causes loss of reference
    ' to the undelying model objects and changes.

    ''' <summary>
    ''' ApplyWhenEmpty - should the VB library apply this default value in case the variable 
    ''' has buen left empty
    ''' </summary>
    Public Property ApplyWhenEmpty As Boolean
        Get
            Return _applyWhenEmpty
        End Get
        Set(value As Boolean)
            ' Marks the parent dirty only on a real change, so setting the same value again does
            ' nothing.
            If _applyWhenEmpty <> value Then
                _applyWhenEmpty = value
                UserMadeChanges()
                OnPropertyChanged(NameOf(ApplyWhenEmpty))
            End If
        End Set
    End Property

    Public ReadOnly Property Parent As EditorPresenter
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' The service container is taken from parent, so parent must not be Nothing.
    ''' </summary>
    Friend Sub New(type As DefaultValueTypePresenter, parent As EditorPresenter)
        MyBase.New(parent.ServiceContainer)

        _parent = parent
        _type = type

    End Sub

    Friend ReadOnly Property DefaultValueTypePresenter As DefaultValueTypePresenter
        Get
            Return _type
        End Get
    End Property

    Friend Overridable Sub CommitChanges()
        Me.DefaultValueTypePresenter.DefaultValueType.ApplyWhenEmpty = _applyWhenEmpty
    End Sub

    ''' <summary>
    ''' Raises the change event without calling UserMadeChanges, so reloading never counts as a user
    ''' edit.
    ''' </summary>
    Friend Overridable Sub RevertChanges()
        _applyWhenEmpty = Me.DefaultValueTypePresenter.DefaultValueType.ApplyWhenEmpty
        OnPropertyChanged(NameOf(ApplyWhenEmpty))
    End Sub

    ''' <summary>
    ''' Passes the edit to the parent editor, which tracks whether there are unsaved changes.
    ''' </summary>
    Protected Sub UserMadeChanges()
        Parent.UserMadeChanges()
    End Sub
End Class

''' <summary>
''' Typed base for type editors. IsAttachedToVariable is read live from the value object, not
''' copied.
''' </summary>
Public Class DefaultValueTypeEditorPresenter(Of T As DefaultValueType)
    Inherits DefaultValueTypeEditorPresenter

    Protected Sub New(type As DefaultValueTypePresenter(Of T), parent As EditorPresenter)
        MyBase.New(type, parent)
    End Sub

    Public ReadOnly Property IsAttachedToVariable As Boolean
        Get
            Return DefaultValueTypePresenter.DefaultValueType.IsAttachedToVariable
        End Get
    End Property
    Friend Shadows ReadOnly Property DefaultValueTypePresenter As DefaultValueTypePresenter(Of T)
        Get
            Return DirectCast(MyBase.DefaultValueTypePresenter, DefaultValueTypePresenter(Of T))
        End Get
    End Property
End Class

''' <summary>
''' The section constructor makes a new value for the choice list. The type constructor wraps an
''' existing value found by FromDefaultValueType.
''' </summary>
Public Class NumberSequenceDefaultValuePresenter
    Inherits DefaultValueTypePresenter(Of NumberSequenceDefaultValue)

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As DefaultValueBaseSection)
        MyBase.New(serviceContainer, New NumberSequenceDefaultValue(section))
    End Sub

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As NumberSequenceDefaultValue)
        MyBase.New(serviceContainer, type)
    End Sub

    ''' <summary>
    ''' parent is cast with DirectCast, so a parent that is not an EditorPresenter throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New NumberSequenceDefaultValueEditorPresenter(Me, DirectCast(parent, EditorPresenter))
    End Function
End Class
''' <summary>
''' Keeps the generator reference as a string until commit. It shows a generator picker only when
''' the value is not attached to a variable.
''' </summary>
Public Class NumberSequenceDefaultValueEditorPresenter
    Inherits DefaultValueTypeEditorPresenter(Of NumberSequenceDefaultValue)

    Private _selectedNumberGenerator As SelectedSectionProperty(Of NumberGeneratorSectionBase)
    Private _numberGeneratorRef As String

    Public Sub New(type As NumberSequenceDefaultValuePresenter, parent As EditorPresenter)
        MyBase.New(type, parent)

        ' When the value is attached to a variable no picker is built, and SelectedNumberGenerator
        ' stays Nothing.
        If Not IsAttachedToVariable Then
            CreateSelectedNumberGeneratorProperty()
        End If
    End Sub

    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        DefaultValueTypePresenter.DefaultValueType.NumberGeneratorRef = _numberGeneratorRef
    End Sub

    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        ' Reloads the reference after the base has reloaded ApplyWhenEmpty. The property event
        ' lets bound controls show the stored value.
        _numberGeneratorRef = DefaultValueTypePresenter.DefaultValueType.NumberGeneratorRef
        OnPropertyChanged(NameOf(NumberGeneratorRef))
    End Sub

    Public ReadOnly Property SelectedNumberGenerator As SelectedSectionProperty(Of NumberGeneratorSectionBase)
        Get
            Return _selectedNumberGenerator
        End Get
    End Property

    Public Property NumberGeneratorRef As String
        Get
            Return _numberGeneratorRef
        End Get
        Set(value As String)
            ' VB string <> treats Nothing and "" as equal. Changing from Nothing to "" therefore
            ' raises no event and does not mark the editor dirty.
            If _numberGeneratorRef <> value Then
                _numberGeneratorRef = value
                UserMadeChanges()
                OnPropertyChanged(NameOf(NumberGeneratorRef))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Called when the picker's selection changes. Clearing the selection stores an empty string,
    ''' which counts as no change when the reference was Nothing.
    ''' </summary>
    Private Sub GeneratorSelected()
        If SelectedNumberGenerator.SelectedSection IsNot Nothing Then
            NumberGeneratorRef = SelectedNumberGenerator.SelectedSection.Id
        Else
            NumberGeneratorRef = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' DirectCast requires that the service container is the Application and that its active mode
    ''' is a ProfileEditorMode; otherwise this throws. The lambdas list all generators of the root
    ''' section, create a new one, read the stored reference and wrap each generator in a
    ''' SelectedNumberGeneratorPresenter.
    ''' </summary>
    Private Sub CreateSelectedNumberGeneratorProperty()
        Dim currentApplication As Application = DirectCast(ServiceContainer, Application)
        Dim editorMode As ProfileEditorMode = DirectCast(currentApplication.ActiveMode, ProfileEditorMode)
        Dim modePresenter As ProfileEditorModePresenter = editorMode.Presenter

        ' Stays Nothing when there is no parent, so no request for an editor of a new section is
        ' wired.
        Dim requestEditor As Action(Of ProfileSection, EditorClosedDelegate) = Nothing
        If Parent IsNot Nothing Then
            Dim parentModePresenter As ProfileEditorModePresenter = Parent.ProfileEditorModePresenter
            requestEditor = Sub(section As ProfileSection, editorClosed As EditorClosedDelegate) parentModePresenter.RequestEditorForNewSection(section, editorClosed, False)
        End If

        _selectedNumberGenerator = New SelectedSectionProperty(Of NumberGeneratorSectionBase) _
        (ServiceContainer,
         Sub()
             GeneratorSelected()
         End Sub,
         requestEditor,
         Function() Parent.SectionPresenter.Section.RootSection.NumberGenerators.AllNumberGenerators,
         Function(where As CreateNewSection) As NumberGeneratorSectionBase
             Dim s As ProfileSection = Parent.SectionPresenter.Section

             Dim result As NumberGeneratorSectionBase
             Dim importsSection As NumberGeneratorsSection = Parent.SectionPresenter.Section.RootSection.Profile.Root.NumberGenerators
             ' Validation is suppressed while the generator is added under the profile root's
             ' NumberGenerators and its children are built. The target feature comes from the
             ' current section. The mode is then rebuilt and validation is queued, all before the
             ' suppression ends.
             Using editorMode.SuppressValidation
                 Dim newSection As XmlNumberGeneratorSection = importsSection.AddChild(Of XmlNumberGeneratorSection)(Function() editorMode.GetDefaultTargetFeature(s), Nothing, Nothing)
                 newSection.CreateChildren()
                 modePresenter.RebuildAndEnqueueValidation()
                 result = newSection
             End Using

             Return result
         End Function,
         Function() DefaultValueTypePresenter.DefaultValueType.NumberGeneratorRef,
         AddressOf Parent.ProfileEditorModePresenter.TrySetSelectedProfileSection,
         Nothing,
         Function(section As NumberGeneratorSectionBase) New SelectedNumberGeneratorPresenter(ServiceContainer, section),
         Nothing,
         Nothing)

        ' The picker's sections are built once the property exists.
        _selectedNumberGenerator.CreateSections()
    End Sub
End Class
''' <summary>
''' Picker item for one number generator. Its header and its display name both show the section's
''' Name.
''' </summary>
Public Class SelectedNumberGeneratorPresenter
    Inherits SelectedSection(Of NumberGeneratorSectionBase)

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As NumberGeneratorSectionBase)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides ReadOnly Property Header As String
        Get
            Return MyBase.Section.Name
        End Get
    End Property
    Public ReadOnly Property DisplayName As String
        Get
            Return MyBase.Section.Name
        End Get
    End Property
End Class

''' <summary>
''' Follows the same two-constructor pattern as the number-sequence presenter. Its editor has only
''' ApplyWhenEmpty to edit.
''' </summary>
Public Class GuidDefaultValuePresenter
    Inherits DefaultValueTypePresenter(Of GuidDefaultValue)

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As DefaultValueBaseSection)
        MyBase.New(serviceContainer, New GuidDefaultValue(section))
    End Sub

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As GuidDefaultValue)
        MyBase.New(serviceContainer, type)
    End Sub

    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New GuidDefaultValueEditorPresenter(Me, DirectCast(parent, EditorPresenter))
    End Function
End Class
''' <summary>
''' Adds no fields, so commit and revert move only ApplyWhenEmpty.
''' </summary>
Public Class GuidDefaultValueEditorPresenter
    Inherits DefaultValueTypeEditorPresenter(Of GuidDefaultValue)

    Public Sub New(type As GuidDefaultValuePresenter, parent As EditorPresenter)
        MyBase.New(type, parent)
    End Sub

End Class

#End Region
