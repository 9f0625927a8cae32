' Edits a format variable type through a buffer of three working values: the source, the format
' expression and the custom expression. RevertChanges loads them from VariableType, and
' CommitChanges writes them back. RevertChanges must run before CommitChanges, or the source must
' be set first, because CommitChanges reads _formatVariableSource.Value. RevertChanges also builds
' two variable pickers. Unlike the buffered values, their selection changes are written straight
' into VariableType.
Imports System.Linq.Expressions
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.SolidWorks

Public Class FormatVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of FormatVariableTypeSection)

    Private _formatVariableSource As FormatValueSourcePresenter
    Private _formatExpression As String
    Private _customExpression As String
    Private _expressionService As IExpressionService

    Friend Sub New(variableType As FormatVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

    ''' <summary>
    ''' This writes the buffered values back only after the base commit has run. The picked
    ''' variables are not written here because the pickers' callbacks have already stored them.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        With VariableTypePresenter.VariableType
            ' The source is stored by enum member name. RevertChanges parses that name back, so
            ' renaming a member makes older saved names fail to parse.
            .FormatTarget = _formatVariableSource.Value.ToString()
            .FormatExpression = _formatExpression
            .CustomExpression = _customExpression
        End With
    End Sub

    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()

        With VariableTypePresenter.VariableType
            Dim formatTarget = .FormatTarget
            ' A null or empty stored target falls back to ValueSource, so a new variable type
            ' opens with that source chosen.
            If String.IsNullOrEmpty(formatTarget) Then
                formatTarget = FormatValueSource.ValueSource.ToString()
            End If
            ' Enum.Parse is case-sensitive and throws ArgumentException for any name that is not a
            ' member.
            Dim er As FormatValueSource = [Enum].Parse(GetType(FormatValueSource), formatTarget)
            _formatVariableSource = New FormatValueSourcePresenter(ServiceContainer, er)
            _formatExpression = .FormatExpression
            _customExpression = .CustomExpression

            ' Both pickers are rebuilt on every revert. Each reads the current reference through
            ' its own lambda rather than through the argument passed here.
            CreateFormatVariableProperty(VariableTypePresenter.VariableType.FormatVariableRef)
            CreateCustomExpressionVariableProperty(VariableTypePresenter.VariableType.CustomExpressionVariableRef)
        End With
    End Sub

    Public Property FormatVariableSource As FormatValueSourcePresenter
        Get
            Return _formatVariableSource
        End Get
        Set
            ' The value is not compared first. Setting the same source again still marks changes
            ' and raises the notification.
            _formatVariableSource = Value
            UserMadeChanges()
            OnPropertyChanged("FormatVariableSource")
        End Set
    End Property

    Public ReadOnly Property FormatVariableSources As IEnumerable
        Get
            ' Each read builds a new presenter for every enum member, and each one translates its
            ' own display name. Equals is what lets a binding match the current one among them.
            Return From e As FormatValueSource In [Enum].GetValues(GetType(FormatValueSource)) Select New FormatValueSourcePresenter(ServiceContainer, e)
        End Get
    End Property

    Public Property FormatExpression As String
        Get
            Return _formatExpression
        End Get
        Set
            _formatExpression = Value
            UserMadeChanges()
            OnPropertyChanged("FormatExpression")
        End Set
    End Property

    Public Property CustomExpression As String
        Get
            Return _customExpression
        End Get
        Set
            _customExpression = Value
            UserMadeChanges()
            OnPropertyChanged("CustomExpression")
        End Set
    End Property

    Public ReadOnly Property ExpressionService As IExpressionService
        Get
            ' No result is kept. Every read asks the root section for a new profile expression
            ' service.
            Return VariableTypePresenter.VariableType.Variable.RootSection.CreateProfileExpressionService()
        End Get
    End Property

    Private _formatSourceVariable As SelectedSectionProperty(Of VariableSection)

    Public ReadOnly Property FormatSourceVariable As SelectedSectionProperty(Of VariableSection)
        Get
            Return _formatSourceVariable
        End Get
    End Property

    ''' <summary>
    ''' This builds the picker for the variable that feeds the format. If there is no Application,
    ''' no active mode or no ProfileEditorModePresenter, it exits early and leaves
    ''' _formatSourceVariable as it was, which is Nothing on the first revert.
    ''' </summary>
    Private Sub CreateFormatVariableProperty(variableRef As String)
        If IsDisposed Then
            Exit Sub
        End If

        Dim selectedSectionChanged As Action =
            Sub()
                ' The picked section goes straight into the variable type, even before
                ' CommitChanges.
                VariableTypePresenter.VariableType.FormatVariable = _formatSourceVariable.SelectedSection

                'Reset selected computed properties...
                If Not String.IsNullOrEmpty(_formatSourceVariable.SelectedSectionRef) Then
                    ' This writes the field directly rather than through the setter, and raises
                    ' the notification by hand. As a result, the UserMadeChanges call below runs
                    ' once per selection change.
                    _formatExpression = String.Empty
                    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("FormatExpression"))
                End If

                UserMadeChanges()
            End Sub

        ' The one-element array holds Nothing, so the list starts with an empty entry before every
        ' profile variable. Union also drops duplicate variables.
        Dim selectableSections As Func(Of IEnumerable(Of VariableSection)) =
         Function() New VariableSection(0) {}.Union(Parent.SectionPresenter.RootSectionPresenter.Profile.Root.Variables.AllVariables)


        Dim applicationCore = DirectCast(ServiceContainer, Application)
        If applicationCore Is Nothing Then
            Exit Sub
        End If

        Dim envelopeEditorMode = applicationCore.ActiveMode
        If envelopeEditorMode Is Nothing Then
            Exit Sub
        End If

        Dim presenter = envelopeEditorMode.Presenter

        Dim modePresenter = DirectCast(presenter, ProfileEditorModePresenter)
        If modePresenter Is Nothing Then
            Exit Sub
        End If

        ' This adds a new variable to the profile's default group, using the mode's default target
        ' feature for this variable type, and then builds its children. Validation is suppressed
        ' throughout, and the Using block ends the suppression even if a step throws.
        Dim createNew As Func(Of CreateNewSection, VariableSection) = Function(what)
                                                                          ' Create new variable command 
                                                                          ' In default group with default type
                                                                          ' And in out VariablesSection profile
                                                                          Dim selectedVariableType = VariableTypePresenter.VariableType

                                                                          Dim newSection As VariableSection
                                                                          Dim defaultGroup = Parent.SectionPresenter.RootSectionPresenter.Profile.Root.Variables.DefaultGroup
                                                                          Using modePresenter.Mode.SuppressValidation()
                                                                              newSection = defaultGroup.AddChild(Of VariableSection)(Function() modePresenter.Mode.GetDefaultTargetFeature(selectedVariableType))
                                                                              newSection.CreateChildren()
                                                                              ' The rebuild and validation request are queued
                                                                              ' while suppression is still active, so they see the
                                                                              ' finished section.
                                                                              modePresenter.RebuildAndEnqueueValidation()
                                                                          End Using

                                                                          Return newSection
                                                                      End Function


        Dim showEditor As Action(Of ProfileSection, EditorClosedDelegate) =
            Sub(section, editorClosed)
                ' The editor-closed callback is passed through unchanged, so the picker learns
                ' when the editor for the new section closes.
                Parent.ProfileEditorModePresenter.RequestEditorForNewSection(section, editorClosed, False)
            End Sub

        Dim createVariable As Func(Of VariableSection, SelectedVariable) =
            Function(section) _
                New SelectedVariable(ServiceContainer, section)

        ' The ref getter is read lazily from VariableType, so it reflects the reference as it
        ' stands whenever the picker asks for it.
        _formatSourceVariable = New SelectedSectionProperty(Of VariableSection)(
                ServiceContainer,
                selectedSectionChanged,
                showEditor,
                selectableSections,
                createNew,
                Function() VariableTypePresenter.VariableType.FormatVariableRef,
                AddressOf modePresenter.TrySetSelectedProfileSection,
                Nothing,
                createVariable,
                Nothing,
                Nothing)

        ' Sections are created only after every callback has been wired up.
        _formatSourceVariable.CreateSections()
    End Sub

    Private _customExpressionVariable As SelectedSectionProperty(Of VariableSection)

    Public ReadOnly Property CustomExpressionVariable As SelectedSectionProperty(Of VariableSection)
        Get
            Return _customExpressionVariable
        End Get
    End Property

    ''' <summary>
    ''' This mirrors CreateFormatVariableProperty, but it is bound to CustomExpressionVariable.
    ''' Picking a variable clears the custom expression rather than the format expression.
    ''' </summary>
    Private Sub CreateCustomExpressionVariableProperty(variableRef As String)
        If IsDisposed Then
            Exit Sub
        End If

        Dim selectedSectionChanged As Action =
            Sub()
                VariableTypePresenter.VariableType.CustomExpressionVariable = _customExpressionVariable.SelectedSection

                'Reset selected computed properties...
                If Not String.IsNullOrEmpty(_customExpressionVariable.SelectedSectionRef) Then
                    ' As in the format picker, the field is written directly, so only the single
                    ' UserMadeChanges call below marks the change.
                    _customExpression = String.Empty
                    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("CustomExpression"))
                End If

                UserMadeChanges()
            End Sub

        Dim selectableSections As Func(Of IEnumerable(Of VariableSection)) =
         Function() New VariableSection(0) {}.Union(Parent.SectionPresenter.RootSectionPresenter.Profile.Root.Variables.AllVariables)


        Dim applicationCore = DirectCast(ServiceContainer, Application)
        If applicationCore Is Nothing Then
            Exit Sub
        End If

        Dim envelopeEditorMode = applicationCore.ActiveMode
        If envelopeEditorMode Is Nothing Then
            Exit Sub
        End If

        Dim presenter = envelopeEditorMode.Presenter

        Dim modePresenter = DirectCast(presenter, ProfileEditorModePresenter)
        If modePresenter Is Nothing Then
            Exit Sub
        End If

        Dim createNew As Func(Of CreateNewSection, VariableSection) = Function(what)
                                                                          ' Create new variable command 
                                                                          ' In default group with default type
                                                                          ' And in out VariablesSection profile
                                                                          Dim selectedVariableType = VariableTypePresenter.VariableType

                                                                          Dim newSection As VariableSection
                                                                          Dim defaultGroup = Parent.SectionPresenter.RootSectionPresenter.Profile.Root.Variables.DefaultGroup
                                                                          Using modePresenter.Mode.SuppressValidation()
                                                                              newSection = defaultGroup.AddChild(Of VariableSection)(Function() modePresenter.Mode.GetDefaultTargetFeature(selectedVariableType))
                                                                              newSection.CreateChildren()
                                                                              modePresenter.RebuildAndEnqueueValidation()
                                                                          End Using

                                                                          Return newSection
                                                                      End Function


        Dim showEditor As Action(Of ProfileSection, EditorClosedDelegate) =
            Sub(section, editorClosed)
                Parent.ProfileEditorModePresenter.RequestEditorForNewSection(section, editorClosed, False)
            End Sub

        Dim createVariable As Func(Of VariableSection, SelectedVariable) =
            Function(section) _
                New SelectedVariable(ServiceContainer, section)

        _customExpressionVariable = New SelectedSectionProperty(Of VariableSection)(
                ServiceContainer,
                selectedSectionChanged,
                showEditor,
                selectableSections,
                createNew,
                Function() VariableTypePresenter.VariableType.CustomExpressionVariableRef,
                AddressOf modePresenter.TrySetSelectedProfileSection,
                Nothing,
                createVariable,
                Nothing,
                Nothing)

        _customExpressionVariable.CreateSections()
    End Sub

End Class
