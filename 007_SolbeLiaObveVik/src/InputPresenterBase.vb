' Presents where a variable's value comes from, and toggles it between model and configuration
' properties, for an input presenter; it also supplies a typed input presenter base and a list
' exception. The selector presenter reads its parent input presenter, that presenter's variable
' proxy and the document mode presenter, and resolves one effective value source in a fixed
' priority order that drives the icon key and tool tip. Its toggle command rewrites the value
' source on both the input presenter and the proxy, then queues a task that refreshes the input
' presenter and the selector. Update must run, for example when items switch, to recompute whether
' the toggle is allowed and to raise change notifications for the bound properties.
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    Public Class VariableValueSourceSelctorPresenter
        Inherits PresenterBase

        Public Sub New(parent As InputPresenterBase)
            ' Passes the parent's service container to the base, so the selector resolves services
            ' from the same container as its input presenter.
            MyBase.New(parent.ServiceContainer)
            _inputPresenter = parent
            ' Assigning the WithEvents field connects the Executed handler declared with Handles
            ' below; CanExecute is set afterwards by Update.
            _toggleValueSourceCommand = New SimpleCommand(ServiceContainer, Nothing)
        End Sub

        Private WithEvents _toggleValueSourceCommand As SimpleCommand

        ''' <summary>
        ''' Flips the source between Model and Configuration. The current source is the input
        ''' presenter's explicit source, else the proxy's topmost one; any other source, such as
        ''' Global or Item, changes nothing apart from the queued refresh.
        ''' </summary>
        Private Sub _toggleVariableSourceCommand_Executed(sender As Object, e As EventArgs) Handles _toggleValueSourceCommand.Executed
            Dim propertiesModePresenter = TryCast(InputPresenter.DocumentManagerModePresenter, PropertiesModePresenter)
            Dim presenter = InputPresenter
            Dim proxy = InputPresenter.VariableProxy
            Dim currentValueSource As VariableValueSource? =
                If(InputPresenter.ValueSource, InputPresenter.VariableProxy.TopmostValueSource)
            If currentValueSource IsNot Nothing Then
                Select Case True
                    Case currentValueSource.Value = VariableValueSource.Model
                        ' The value is read before switching so that the value the user sees is
                        ' written back as the configuration value, e.g. a model value of 5 becomes
                        ' a configuration value of 5.
                        Dim variableValue = proxy.Value
                        presenter.ValueSource = VariableValueSource.Configuration
                        proxy.ValueSource = VariableValueSource.Configuration
                        proxy.Value = variableValue
                    Case currentValueSource.Value = VariableValueSource.Configuration
                        Dim modelValue = proxy.ModelValue
                        ' Clearing the value while the proxy is still in Configuration wipes the
                        ' configuration-level value; the saved model value is then reassigned once
                        ' the proxy is in Model.
                        proxy.Value = Nothing
                        presenter.ValueSource = VariableValueSource.Model
                        proxy.ValueSource = VariableValueSource.Model
                        proxy.Value = modelValue
                End Select
            Else
                ' With no source known at all, the variable is treated as if it came from the
                ' model and is moved to Configuration the same way.
                Dim variableValue = InputPresenter.VariableProxy.Value
                InputPresenter.ValueSource = VariableValueSource.Configuration
                InputPresenter.VariableProxy.ValueSource = VariableValueSource.Configuration
                InputPresenter.VariableProxy.Value = variableValue
            End If
            ' The refresh runs as a queued application task rather than inline, and it updates the
            ' input presenter before this selector so the selector reads the new state.
            InputPresenter.DocumentManagerModePresenter.Mode.Application.EnqueueTask(
                Sub(t)
                    InputPresenter.Update(t)
                    Update()
                End Sub, "Update variable source toggler", Nothing, Nothing, False, False)
        End Sub


        ''' <summary>
        ''' Maps the resolved ValueSource to an icon key: unset or Model gives "Model", Item and
        ''' ItemReference give "Item", and every other source, such as Global, falls through to
        ''' "Configuration".
        ''' </summary>
        Public ReadOnly Property IconResourceKey As String
            Get
                Dim currentValueSource As VariableValueSource? = ValueSource
                Select Case True
                    Case currentValueSource Is Nothing, currentValueSource.Value = VariableValueSource.Model
                        Return "Model"
                    Case currentValueSource.Value = VariableValueSource.Item, currentValueSource.Value = VariableValueSource.ItemReference
                        Return "Item"
                    Case Else
                        Return "Configuration"
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Nothing gets the same label as Model, matching how IconResourceKey treats an unset
        ''' source; values outside the listed ones get a fallback label instead of an exception.
        ''' </summary>
        Private Function GetToolTip(vs As VariableValueSource?) As String
            If vs Is Nothing Then Return "Model Property"

            Select Case vs.Value
                Case VariableValueSource.Manual
                    Return "Manual"
                Case VariableValueSource.Global
                    Return "Global"
                Case VariableValueSource.Model
                    Return "Model Property"
                Case VariableValueSource.Configuration
                    Return "Configuration Property"
                Case VariableValueSource.ModelConfiguration
                    Return "Model and Configuration Property"
                Case VariableValueSource.AllConfigurations
                    Return "All Configurations"
                Case VariableValueSource.DerivedConfigurations
                    Return "Derived Configurations"
                Case VariableValueSource.Item
                    Return "Item"
                Case VariableValueSource.ItemReference
                    Return "Item Reference"
                Case VariableValueSource.Hybrid
                    Return "Hybrid"
                Case Else
                    Return "Unknown variable value source"
            End Select
        End Function

        Public ReadOnly Property ToolTip As String
            Get
                Dim proxy = InputPresenter?.VariableProxy
                If proxy Is Nothing Then Return "Error: No variable proxy"
                Dim targetValueSource As VariableValueSource? =
                    proxy.Definition.PrimaryTarget?.ValueSource

                ' When the definition's primary target is Manual, the tip describes the source
                ' actually in use (topmost, else the resolved ValueSource). It adds a click hint
                ' only when the toggle is enabled: Configuration offers Model, and anything else,
                ' including unset, offers Configuration.
                If targetValueSource IsNot Nothing AndAlso targetValueSource = VariableValueSource.Manual Then
                    targetValueSource = proxy.TopmostValueSource

                    If targetValueSource Is Nothing Then
                        targetValueSource = ValueSource
                    End If
                    Dim result = GetToolTip(targetValueSource)
                    If _toggleValueSourceCommand.CanExecute Then
                        If targetValueSource IsNot Nothing AndAlso targetValueSource = VariableValueSource.Configuration Then
                            result &= vbCrLf & "Click to change to Model Property."
                        Else
                            result &= vbCrLf & "Click to change to Configuration Property."
                        End If
                    End If

                    Return result
                Else
                    Dim topmostValueSource As VariableValueSource? = proxy.TopmostValueSource
                    ' Comparing as Integer? makes a missing side yield Nothing, which If treats as
                    ' False. So a target of Global with no topmost source gives "Model Property",
                    ' a line break, then "Defined in Profile as Global".
                    If CType(targetValueSource, Integer?) = CType(topmostValueSource, Integer?) Then
                        Return GetToolTip(targetValueSource) & vbCrLf & "Defined in Profile"
                    Else
                        Return GetToolTip(topmostValueSource) & vbCrLf & "Defined in Profile" &
                            " as " & GetToolTip(targetValueSource)
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Resolves the displayed source in priority order: no proxy gives Model, then the
        ''' properties document mode unless it is Manual or Hybrid, then the input presenter's
        ''' explicit source, then the proxy's topmost source, then unset for a multi-selection, then
        ''' the primary target's own source.
        ''' </summary>
        Public ReadOnly Property ValueSource As VariableValueSource?
            Get
                Dim proxy = InputPresenter?.VariableProxy
                If proxy Is Nothing Then Return VariableValueSource.Model
                Dim docModePP = TryCast(InputPresenter.DocumentManagerModePresenter, PropertiesModePresenter)
                ' The document mode's source overrides every other source, except when that mode
                ' is Manual or Hybrid.
                If docModePP IsNot Nothing AndAlso docModePP.VariableValueSource <> VariableValueSource.Hybrid AndAlso
                    docModePP.VariableValueSource <> VariableValueSource.Manual Then
                    Return docModePP.VariableValueSource
                End If
                Dim inputValueSource As VariableValueSource? = InputPresenter.ValueSource
                If inputValueSource IsNot Nothing Then Return InputPresenter.ValueSource
                Dim topValueSource As VariableValueSource? = proxy.TopmostValueSource
                If topValueSource IsNot Nothing Then Return topValueSource.Value
                'if multisel, and no manual value is set, don't set a value source
                Dim multiVariableProxy = TryCast(proxy, MultiSelectionVariableProxy)
                ' A multi-selection proxy holding a single selection continues to the definition
                ' fallback like an ordinary proxy.
                If multiVariableProxy IsNot Nothing AndAlso multiVariableProxy.Selections.Count > 1 Then
                    Return Nothing 'show as unset
                End If

                'If variable is unset
                Dim defValueSource As VariableValueSource?
                Dim definitionInputTarget As VariableTargetSection =
                    proxy.Definition.PrimaryTarget
                defValueSource = definitionInputTarget?.ValueSource
                If defValueSource IsNot Nothing AndAlso defValueSource = VariableValueSource.Manual Then
                    'A manual value source is shown as a model property
                    Return VariableValueSource.Model
                End If
                ' A primary target that is missing or has no value source yields Nothing, which
                ' shows as unset.
                Return defValueSource
            End Get
        End Property

        ''' <summary>
        ''' Does nothing unless the document mode presenter is a PropertiesModePresenter; in that
        ''' case no change notifications are raised either.
        ''' </summary>
        Public Sub Update()

            'DMM should call update when switching items
            Dim docModePP = TryCast(InputPresenter.DocumentManagerModePresenter, PropertiesModePresenter)


            If docModePP IsNot Nothing Then
                Dim scope = InputPresenter.VariableProxy?.Definition
                Dim targetValueSource As VariableValueSource?
                Dim scopeIsManual As Boolean = False
                If scope IsNot Nothing Then
                    targetValueSource = scope.PrimaryTarget?.ValueSource
                    scopeIsManual = targetValueSource IsNot Nothing AndAlso targetValueSource = VariableValueSource.Manual
                End If

                Select Case docModePP.VariableValueSource
                    Case VariableValueSource.Manual, VariableValueSource.Hybrid
                        ' Toggling is allowed only when the document mode is Manual or Hybrid and
                        ' the variable's primary target source is Manual; a missing definition or
                        ' target leaves scopeIsManual False.
                        _toggleValueSourceCommand.CanExecute = scopeIsManual
                    Case Else
                        _toggleValueSourceCommand.CanExecute = False
                End Select
                ' These notifications make bindings re-read the three computed properties, which
                ' have no backing fields and depend on the proxy, the input presenter and the
                ' mode.
                OnPropertyChanged(New PropertyChangedEventArgs("ValueSource"))
                OnPropertyChanged(New PropertyChangedEventArgs("ToolTip"))
                OnPropertyChanged(New PropertyChangedEventArgs("IconResourceKey"))
            End If
        End Sub

        Public ReadOnly Property InputPresenter As InputPresenterBase
            Get
                Return _inputPresenter
            End Get
        End Property
        Private _inputPresenter As InputPresenterBase
        Public ReadOnly Property ToggleValueSourceCommand As SimpleCommand
            Get
                Return _toggleValueSourceCommand
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Adds a strongly typed view of the variable's type section. DirectCast throws
    ''' InvalidCastException when the section is not a T, so each subclass must be paired with the
    ''' matching variable type.
    ''' </summary>
    Public MustInherit Class InputPresenterBase(Of T As VariableTypeSection)
        Inherits InputPresenterBase

        ''' <summary> Constructor for variable within a profile section</summary>
        Protected Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection,
                          keepUnchangedByUser As Boolean)
            ' VariableSection is read only after the base constructor has run.
            MyBase.New(parent, section, keepUnchangedByUser)
            _variableType = DirectCast(VariableSection.Type, T)
        End Sub

        Protected Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
            MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
            ' Here the type comes from the proxy's definition rather than from a profile section.
            _variableType = DirectCast(variable.Definition.Type, T)
        End Sub

        Public ReadOnly Property VariableType As T
            Get
                Return _variableType
            End Get
        End Property
        Private _variableType As T

        Public ReadOnly Property IsConfigurationSpecific As Boolean
            Get
                Return _isConfigurationSpecific
            End Get
        End Property
        Private _isConfigurationSpecific As Boolean
        ''' <summary>
        ''' Validation comes first: an error, then a warning, shows the proxy's validation message.
        ''' Otherwise the proxy's own tip is used, or an empty string when there is no proxy.
        ''' </summary>
        Public Overrides ReadOnly Property ToolTip As String
            Get
                If Not IsValid Then
                    Return VariableProxy.ValidationMessage
                End If
                If IsWarning Then
                    Return VariableProxy.ValidationMessage
                End If
                If VariableProxy IsNot Nothing Then
                    Return VariableProxy.ToolTip
                End If
                Return String.Empty
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries only a message, with no inner exception or extra data.
    ''' </summary>
    Public Class ListPresenterException
        Inherits System.Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
