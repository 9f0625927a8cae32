' Supplies WPF binding helpers: value converters between Booleans and other values, command
' bindings that answer CanExecute and Executed, and an attached binding that calls a method when a
' routed event fires. Command bindings either look up a named parameterless method on a target
' object by reflection, or pass the query to a CommandSink that keeps a table of callbacks per
' command. Setting the CommandSink attached property pushes the sink into each CommandSinkBinding
' already in the element's CommandBindings. It does this at once if the element is loaded,
' otherwise on its Loaded event, so those bindings must be present by then. EventMethodBinding
' copies its host element's DataContext, so its TargetObject and Parameter can be bound in XAML.
Imports System.Windows
Imports System.Windows.Data

Public Class BooleanInverterConverter
    Implements IValueConverter

    ''' <summary>
    ''' CBool accepts Booleans and convertible values such as the strings "True" or "False"; a value
    ''' it cannot convert throws InvalidCastException instead of returning a fallback.
    ''' </summary>
    Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Return Not CBool(value)
    End Function

    ''' <summary>
    ''' Negating is its own inverse, so two-way bindings round-trip: True becomes False on the way
    ''' in and goes back to True on the way out.
    ''' </summary>
    Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Not CBool(value)
    End Function
End Class

Public Class BooleanInverterConverterExtension
    Inherits System.Windows.Markup.MarkupExtension

    ''' <summary>
    ''' A new converter comes back on each use, so XAML can name the converter inline without
    ''' declaring a shared resource.
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object
        Return New BooleanInverterConverter()
    End Function
End Class



''' <summary>
''' The Convert direction maps a T to a Boolean and ConvertBack maps a Boolean to a T. ValueWhenTrue
''' and ValueWhenFalse are plain CLR properties, so XAML can only set them to fixed values; they
''' cannot be binding targets.
''' </summary>
Public Class TypedBooleanConverter(Of T)
    Inherits DependencyObject
    Implements IValueConverter

    Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Return DoConvert(value, targetType, parameter, culture)
    End Function

    Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return DoConvertBack(value, targetType, parameter, culture)
    End Function

    Private _valueWhenTrue As T
    Public Property ValueWhenTrue As T
        Get
            Return _valueWhenTrue
        End Get
        Set(value As T)
            _valueWhenTrue = value
        End Set
    End Property

    Private _valueWhenFalse As T
    Public Property ValueWhenFalse As T
        Get
            Return _valueWhenFalse
        End Get
        Set(value As T)
            _valueWhenFalse = value
        End Set
    End Property

    ''' <summary>
    ''' The result is True only when value equals ValueWhenTrue. For a value-type T such as
    ''' Visibility, the Is Nothing test is never true, and the boxed values are compared: with
    ''' ValueWhenTrue = Visible, an incoming Visible gives True, while Collapsed or Nothing gives
    ''' False.
    ''' </summary>
    Protected Overridable Function DoConvert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Boolean
        If Not Me.ValueWhenTrue Is Nothing AndAlso Me.ValueWhenTrue.Equals(value) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Only a boxed Boolean True selects ValueWhenTrue; the string "True", Nothing, False or
    ''' anything else all fall back to ValueWhenFalse.
    ''' </summary>
    Protected Overridable Function DoConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As T
        If Not value Is Nothing AndAlso Object.Equals(value, True) Then
            Return Me.ValueWhenTrue
        End If
        Return Me.ValueWhenFalse
    End Function
End Class

Public Class BooleanToStringConverter
    Inherits TypedBooleanConverter(Of String)

    ''' <summary>
    ''' A null value is treated as an empty string, and the comparison uses the current culture and
    ''' ignores case, so with ValueWhenTrue = "Yes" both "yes" and "YES" give True. ConvertBack is
    ''' inherited and returns the configured strings.
    ''' </summary>
    Protected Overrides Function DoConvert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Boolean
        Dim valueAsString As String = String.Empty

        If Not value Is Nothing Then
            valueAsString = value.ToString()
        End If

        If Me.ValueWhenTrue IsNot Nothing AndAlso String.Equals(Me.ValueWhenTrue, valueAsString, StringComparison.CurrentCultureIgnoreCase) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class

''' <summary>
''' Relies entirely on the base equality test, so set ValueWhenTrue and ValueWhenFalse to the
''' Visibility values the binding should map.
''' </summary>
Public Class BooleanToVisibilityConverter
    Inherits TypedBooleanConverter(Of Visibility)
End Class


''' <summary>
''' Behaves exactly like BooleanInverterConverter: both directions negate the value produced by
''' CBool.
''' </summary>
Public Class BooleanValueInverterConverter
    Implements IValueConverter

    Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Return Not CBool(value)
    End Function

    Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Not CBool(value)
    End Function
End Class

Public Class CommandMethodBinding
    Inherits Input.CommandBinding

    ''' <summary>
    ''' When no CanExecute method is named, the command is always enabled and the query stops here.
    ''' When a method is named, it must be a public parameterless method returning Boolean. If it is
    ''' not found or has another return type, the event is left unhandled and the routed query
    ''' continues up the element tree.
    ''' </summary>
    Private Sub CommandMethodBinding_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs) Handles MyBase.CanExecute
        If Me.CanExecuteMethodName Is Nothing OrElse Me.CanExecuteMethodName.Length = 0 Then
            e.CanExecute = True
            e.Handled = True
            Return
        End If

        Dim targetInfo As Reflection.MethodInfo = Nothing
        If Not _targetObject Is Nothing Then
            ' The empty Type array restricts the lookup to an overload with no parameters.
            targetInfo = _targetObject.GetType().GetMethod(_canExecuteMethodName, New Type(-1) {})
        End If

        If Not targetInfo Is Nothing AndAlso Not targetInfo.ReturnType Is Nothing AndAlso targetInfo.ReturnType.Equals(GetType(Boolean)) Then
            e.CanExecute = CBool(targetInfo.Invoke(_targetObject, New Object(-1) {}))
            e.Handled = True
        End If



    End Sub

    ''' <summary>
    ''' Any public parameterless method with the given name is invoked and its return value is
    ''' ignored. The event is never marked handled, so an Executed handler higher in the tree can
    ''' also run.
    ''' </summary>
    Private Sub CommandMethodBinding_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs) Handles MyBase.Executed
        If Me.ExecuteMethodName Is Nothing OrElse Me.ExecuteMethodName.Length = 0 Then
            Return
        End If

        If Not _targetObject Is Nothing Then
            Dim targetInfo As Reflection.MethodInfo = _targetObject.GetType().GetMethod(_executeMethodName, New Type(-1) {})
            If Not targetInfo Is Nothing Then
                targetInfo.Invoke(_targetObject, New Object(-1) {})
            End If
        End If
    End Sub

    Private _canExecuteMethodName As String = String.Empty
    Public Property CanExecuteMethodName As String
        Get
            Return _canExecuteMethodName
        End Get
        Set(value As String)
            _canExecuteMethodName = value
        End Set
    End Property

    Private _executeMethodName As String = String.Empty
    Public Property ExecuteMethodName As String
        Get
            Return _executeMethodName
        End Get
        Set(value As String)
            _executeMethodName = value
        End Set
    End Property

    Private _previewExecuteMethodName As String = String.Empty
    Public Property PreviewExecuteMethodName As String
        Get
            Return _previewExecuteMethodName
        End Get
        Set(value As String)
            _previewExecuteMethodName = value
        End Set
    End Property

    Private _previewCanExecuteMethodName As String = String.Empty
    Public Property PreviewCanExecuteMethodName As String
        Get
            Return _previewCanExecuteMethodName
        End Get
        Set(value As String)
            _previewCanExecuteMethodName = value
        End Set
    End Property

    Private _targetObject As Object
    Public Property TargetObject As Object
        Get
            Return _targetObject
        End Get
        Set(value As Object)
            _targetObject = value
        End Set
    End Property
End Class

''' <summary>
''' Holds the CommandSink pushed in by CommandSinkHelper and forwards both routed events to it. The
''' sink, not this binding, decides through the ByRef flag whether routing stops.
''' </summary>
Public Class CommandSinkBinding
    Inherits Input.CommandBinding

    Private _commandSink As ICommandSink
    Friend Property CommandSink As ICommandSink
        Get
            Return _commandSink
        End Get
        Set(value As ICommandSink)
            _commandSink = value
        End Set
    End Property

    ''' <summary>
    ''' The attached property is declared as ICommandSink, but the change callback casts the new
    ''' value to the concrete CommandSink class.
    ''' </summary>
    Public Shared ReadOnly CommandSinkProperty As DependencyProperty = DependencyProperty.RegisterAttached("CommandSink", GetType(ICommandSink), GetType(CommandSinkBinding), New PropertyMetadata(Nothing, AddressOf OnCommandSinkChanged))



    ''' <summary>
    ''' wasHandled stays False when there is no sink or the sink does not know the command. In that
    ''' case CanExecute is left untouched and the query keeps routing to outer bindings.
    ''' </summary>
    Private Sub CommandSinkBinding_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs) Handles MyBase.CanExecute
        Dim wasHandled As Boolean = False
        If Not _commandSink Is Nothing Then
            e.CanExecute = _commandSink.CanExecuteCommand(e.Command, e.Parameter, wasHandled)
        End If
        e.Handled = wasHandled
    End Sub

    Private Sub CommandSinkBinding_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs) Handles MyBase.Executed
        Dim wasHandled As Boolean = False
        If Not _commandSink Is Nothing Then
            _commandSink.ExecuteCommand(e.Command, e.Parameter, wasHandled)
        End If
        e.Handled = wasHandled
    End Sub

    Public Shared Function GetCommandSink(obj As DependencyObject) As ICommandSink
        Return DirectCast(obj.GetValue(CommandSinkProperty), ICommandSink)
    End Function

    Public Shared Sub SetCommandSink(obj As DependencyObject, value As ICommandSink)
        obj.SetValue(CommandSinkProperty, value)
    End Sub

    ''' <summary>
    ''' The helper is created per change and subscribes to the element's Loaded event through its
    ''' WithEvents fields; that subscription keeps the helper alive until Loaded fires.
    ''' </summary>
    Private Shared Sub OnCommandSinkChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim newSink As CommandSink = DirectCast(e.NewValue, CommandSink)
        Dim helper = New CommandSinkHelper(sender, newSink)
        helper.DoHelp()
    End Sub

    ''' <summary>
    ''' Handles both FrameworkElement and FrameworkContentElement because each exposes IsLoaded,
    ''' Loaded and CommandBindings separately without a shared base type.
    ''' </summary>
    Private Class CommandSinkHelper
        Public Sub New(value As DependencyObject, commandSink As CommandSink)
            _fe = TryCast(value, FrameworkElement)
            _fce = TryCast(value, FrameworkContentElement)
            Me._commandSink = commandSink
        End Sub

        Private WithEvents _fce As FrameworkContentElement
        Private WithEvents _fe As FrameworkElement
        Private _commandSink As CommandSink

        Public Sub DoHelp()
            ' AndAlso matters here: IsLoaded dereferences _fce when _fe is Nothing, so it must not
            ' run when IsValid has found both fields empty.
            If Me.IsValid AndAlso Me.IsLoaded Then
                ProcessCommandSinkChanged()
            End If
        End Sub

        Public ReadOnly Property Value As DependencyObject
            Get
                If Not _fe Is Nothing Then
                    Return _fe
                Else
                    Return _fce
                End If
            End Get
        End Property

        Public ReadOnly Property CommandSink As CommandSink
            Get
                Return _commandSink
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                If _fe Is Nothing And _fce Is Nothing Then
                    Return False
                End If
                Return True
            End Get
        End Property

        Public ReadOnly Property IsLoaded As Boolean
            Get
                If Not _fe Is Nothing Then
                    Return _fe.IsLoaded
                Else
                    Return _fce.IsLoaded
                End If
            End Get
        End Property

        Public ReadOnly Property CommandBindings As Input.CommandBindingCollection
            Get
                If Not _fe Is Nothing Then
                    Return _fe.CommandBindings
                Else
                    Return _fce.CommandBindings
                End If
            End Get
        End Property

        ''' <summary>
        ''' Clearing the WithEvents field removes the Loaded handler, so the deferred update runs
        ''' only once and the helper can then be collected.
        ''' </summary>
        Private Sub _fe_Loaded(sender As Object, e As RoutedEventArgs) Handles _fe.Loaded
            ProcessCommandSinkChanged()
            _fe = Nothing
            _commandSink = Nothing
        End Sub

        Private Sub _fce_Loaded(sender As Object, e As RoutedEventArgs) Handles _fce.Loaded
            ProcessCommandSinkChanged()
            _fce = Nothing
            _commandSink = Nothing
        End Sub

        ''' <summary>
        ''' Only bindings whose type is exactly CommandSinkBinding receive the sink, so subclasses
        ''' are skipped. Bindings added to the collection after this runs never get the sink.
        ''' </summary>
        Public Sub ProcessCommandSinkChanged()
            If Not Me.CommandBindings Is Nothing Then
                For Each binding As Input.CommandBinding In Me.CommandBindings
                    If binding.GetType().Equals(GetType(CommandSinkBinding)) Then
                        DirectCast(binding, CommandSinkBinding).CommandSink = Me._commandSink
                    End If
                Next
            End If
        End Sub
    End Class
End Class

''' <summary>
''' Maps each command to its execute and can-execute callbacks. The ByRef handled flag is set to
''' True only for registered commands, which lets unregistered commands route on.
''' </summary>
Public Class CommandSink
    Inherits DependencyObject
    Implements ICommandSink

    Public Sub New()
        _commandCallbacksToCommandMap = New Dictionary(Of Input.ICommand, CommandCallbacks)()
    End Sub

    Private ReadOnly _commandCallbacksToCommandMap As Dictionary(Of Input.ICommand, CommandSink.CommandCallbacks)

    ''' <summary>
    ''' The first registration for a command wins; later calls with the same command are silently
    ''' ignored, so unregister first to replace callbacks. A null command makes the dictionary
    ''' throw.
    ''' </summary>
    Public Sub RegisterCommand(command As Input.ICommand, execute As Action(Of Object), canExecute As Predicate(Of Object)) Implements ICommandSink.RegisterCommand
        If Not Me._commandCallbacksToCommandMap.ContainsKey(command) Then
            Me._commandCallbacksToCommandMap.Add(command, New CommandCallbacks(execute, canExecute))
        End If
    End Sub

    Public Sub UnregisterCommand(command As Input.ICommand) Implements ICommandSink.UnregisterCommand
        If Me._commandCallbacksToCommandMap.ContainsKey(command) Then
            Me._commandCallbacksToCommandMap.Remove(command)
        End If
    End Sub

    ''' <summary>
    ''' Both callbacks are invoked without a null check, so a registration must supply a non-null
    ''' execute and canExecute.
    ''' </summary>
    Public Sub ExecuteCommand(command As Input.ICommand, parameter As Object, ByRef handled As Boolean) Implements ICommandSink.ExecuteCommand
        If Me._commandCallbacksToCommandMap.ContainsKey(command) Then
            handled = True
            Dim item As CommandCallbacks = Me._commandCallbacksToCommandMap(command)
            item.Execute.Invoke(parameter)
        End If
    End Sub

    ''' <summary>
    ''' An unregistered command reports False and leaves handled at whatever the caller passed in,
    ''' which CommandSinkBinding initialises to False.
    ''' </summary>
    Public Function CanExecuteCommand(command As Input.ICommand, parameter As Object, ByRef handled As Boolean) As Boolean Implements ICommandSink.CanExecuteCommand
        Dim canExec As Boolean = False

        If Me._commandCallbacksToCommandMap.ContainsKey(command) Then
            handled = True
            Dim item As CommandCallbacks = Me._commandCallbacksToCommandMap(command)
            canExec = item.CanExecute.Invoke(parameter)
        End If

        Return canExec
    End Function

    Private Class CommandCallbacks

        Public Sub New()
        End Sub

        Public Sub New(execute As Action(Of Object), canExecute As Predicate(Of Object))
            Me.Execute = execute
            Me.CanExecute = canExecute
        End Sub

        Private _canExecute As Predicate(Of Object)
        Public Property CanExecute As Predicate(Of Object)
            Get
                Return _canExecute
            End Get
            Set(value As Predicate(Of Object))
                _canExecute = value
            End Set
        End Property

        Private _execute As Action(Of Object)
        Public Property Execute As Action(Of Object)
            Get
                Return _execute
            End Get
            Set(value As Action(Of Object))
                _execute = value
            End Set
        End Property
    End Class
End Class

''' <summary>
''' Turns a count into True once it reaches TrueLimit. The binding is one-way: ConvertBack returns
''' Binding.DoNothing, so the source is never written.
''' </summary>
Public Class CountToBooleanConverter
    Inherits DependencyObject
    Implements IValueConverter

#Region "TrueLimit Dependency Property"

    Public Shared ReadOnly TrueLimitProperty As DependencyProperty = DependencyProperty.Register(NameOf(TrueLimit), GetType(Integer), GetType(CountToBooleanConverter), New FrameworkPropertyMetadata(Nothing))

    Public Property TrueLimit As Integer
        Get
            Return CInt(GetValue(TrueLimitProperty))
        End Get
        Set(ByVal value As Integer)
            SetValue(TrueLimitProperty, value)
        End Set
    End Property

    Public Sub New()
        ' With TrueLimit set to 1 here, a count of 0 gives False and counts of 1 or more give
        ' True, which suits checks for a non-empty collection.
        Me.TrueLimit = 1
    End Sub

#End Region 'Count TrueLimit Dependency Property

#Region "IValueConverter Members"

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' CInt converts the bound value, so a Nothing count becomes 0 and values that cannot
        ' convert throw.
        Return CInt(value) >= Me.TrueLimit
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

#End Region 'IValueConverter Members
End Class


#Region "EnumHelper"

' Generic class that can be used by any other class using enum
Public Class EnumHelper(Of T)
    ''' <summary>
    ''' The protected constructor allows the class only to be derived from, as EnumHelperExample
    ''' does; all useful members are shared.
    ''' </summary>
    Protected Sub New()
    End Sub

    Public Shared ReadOnly Property Values As T()
        Get
            ' Enum.GetValues already returns a T() at run time, so the DirectCast succeeds. A T
            ' that is not an enum makes GetValues throw ArgumentException. Each access builds a
            ' new array.
            Dim v As Array = [Enum].GetValues(GetType(T))
            Return DirectCast(v, T())
        End Get
    End Property

    Public Shared ReadOnly Property Names As String()
        Get
            Return [Enum].GetNames(GetType(T))
        End Get
    End Property
End Class

' Declare a class that inherits from the EnumHelper
' and instantiate it with the enum we want to encapsulate
Friend Class EnumHelperExample
    Inherits EnumHelper(Of MessageBoxResult)
End Class
#End Region 'EnumHelper

#Region "Event Method Binding"

''' <summary>
''' Each call increments and returns the counter, so successive calls give 1, 2, 3. This makes it a
''' simple TargetObject whose results show up in EventMethodBinding.ReturnValue.
''' </summary>
Public Class TestEventTarget
    Private _counter As Integer = 0

    Public Function GetNextNumber() As Integer
        _counter += 1
        Return _counter
    End Function
End Class

''' <summary>
''' Derives from FrameworkElement only to gain DataContext and binding support, so TargetObject and
''' Parameter can bind to the host element's data.
''' </summary>
Public Class EventMethodBinding
    Inherits FrameworkElement

#Region "EventBinding Attached Dependency Property"

    Public Shared ReadOnly EventBindingProperty As DependencyProperty = DependencyProperty.RegisterAttached("EventBinding", GetType(EventMethodBinding), GetType(EventMethodBinding), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnEventBindingChanged)))

    Public Shared Function GetEventBinding(element As DependencyObject) As EventMethodBinding
        If element Is Nothing Then Throw New ArgumentNullException("element")
        Return DirectCast(element.GetValue(EventMethodBinding.EventBindingProperty), EventMethodBinding)
    End Function

    Public Shared Sub SetEventBinding(element As DependencyObject, value As EventMethodBinding)
        If element Is Nothing Then Throw New ArgumentNullException("element")
        element.SetValue(EventMethodBinding.EventBindingProperty, value)
    End Sub

    ''' <summary>
    ''' The new binding hooks the host's event and binds its DataContext to the host's DataContext.
    ''' An element that is not a UIElement makes the DirectCast throw. The old binding's EventSource
    ''' is cleared, which unhooks its handler.
    ''' </summary>
    Private Shared Sub OnEventBindingChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If e.NewValue IsNot Nothing Then
            Dim methodBinding As EventMethodBinding = DirectCast(e.NewValue, EventMethodBinding)
            methodBinding.EventSource = DirectCast(d, UIElement)
            Dim dataContextBinding As New Binding("DataContext")
            dataContextBinding.Source = d
            methodBinding.SetBinding(FrameworkElement.DataContextProperty, dataContextBinding)
        End If

        If e.OldValue IsNot Nothing Then
            DirectCast(e.OldValue, EventMethodBinding).EventSource = Nothing
        End If
    End Sub

#End Region 'EventBinding Attached Dependency Property

#Region "EventSource and Event Properties"

    Private _eventSource As UIElement
    Private _event As [RoutedEvent]
    ''' <summary>
    ''' The setter and the Event setter follow the same pattern: detach from the old pair, store the
    ''' new value, then attach only when both source and event are set. Because of this, the order
    ''' in which XAML assigns them does not matter.
    ''' </summary>
    Private Property EventSource As UIElement
        Get
            Return Me._eventSource
        End Get
        Set(ByVal value As UIElement)
            If Me._eventSource IsNot Nothing AndAlso Me._event IsNot Nothing Then
                Me.DetachEventHandlersFrom(Me._eventSource, Me._event)
            End If

            Me._eventSource = value

            If Me._eventSource IsNot Nothing AndAlso Me._event IsNot Nothing Then
                Me.AttachEventHandlersTo(Me._eventSource, Me._event)
            End If
        End Set
    End Property

    Public Property [Event] As [RoutedEvent]
        Get
            Return Me._event
        End Get
        Set(ByVal value As [RoutedEvent])
            If Me._eventSource IsNot Nothing AndAlso Me._event IsNot Nothing Then
                Me.DetachEventHandlersFrom(Me._eventSource, Me._event)
            End If

            Me._event = value

            If Me._eventSource IsNot Nothing AndAlso Me._event IsNot Nothing Then
                Me.AttachEventHandlersTo(Me._eventSource, Me._event)
            End If
        End Set
    End Property

#End Region 'EventSource  and Event Properties

#Region "Target Object Dependency Property"

    Public Shared ReadOnly TargetObjectProperty As DependencyProperty = DependencyProperty.Register(NameOf(TargetObject), GetType([Object]), GetType(EventMethodBinding), New FrameworkPropertyMetadata(Nothing))

    Public Property TargetObject As [Object]
        Get
            Return GetValue(EventMethodBinding.TargetObjectProperty)
        End Get
        Set(ByVal value As [Object])
            SetValue(EventMethodBinding.TargetObjectProperty, value)
        End Set
    End Property

#End Region 'Target Object Dependency property

#Region "Method Name Property"

    Public Property MethodName As String

#End Region 'Method Name Property

#Region "Methods for attaching and detaching from the event"

    Private Sub AttachEventHandlersTo(ByVal eventSource As UIElement, ByVal [event] As RoutedEvent)
        If eventSource Is Nothing Then Throw New ArgumentNullException("eventSource")
        If [event] Is Nothing Then Throw New InvalidOperationException("Event==NULL")
        eventSource.AddHandler([event], New RoutedEventHandler(AddressOf HandleEvent))
    End Sub

    Private Sub DetachEventHandlersFrom(ByVal eventSource As UIElement, ByVal [event] As RoutedEvent)
        If eventSource Is Nothing Then Throw New ArgumentNullException("eventSource")
        If [event] Is Nothing Then Throw New InvalidOperationException("Event==NULL")
        ' RemoveHandler finds the earlier handler even though a new delegate is built here,
        ' because delegates compare equal when they share the same target and method.
        eventSource.RemoveHandler([event], New RoutedEventHandler(AddressOf HandleEvent))
    End Sub

#End Region 'Methods for attaching and detaching from the event

#Region "The event handler, gets called when event fires."

    ''' <summary>
    ''' Does nothing until TargetObject is set. A non-null Parameter is passed as the single
    ''' argument; otherwise the method is called with none.
    ''' </summary>
    Protected Overridable Sub HandleEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'Only call the method if the binding is valid.
        If Me.TargetObject IsNot Nothing Then
            Dim parameters As [Object]() = New [Object](-1) {}

            If Me.Parameter IsNot Nothing Then
                parameters = New [Object]() {Me.Parameter}
            End If

            ' The lookup is by name only: overloaded names make GetMethod throw
            ' AmbiguousMatchException, and a Nothing MethodName throws ArgumentNullException. A
            ' method that is not found is skipped silently.
            Dim targetMethod As System.Reflection.MethodInfo = Me.TargetObject.[GetType]().GetMethod(Me.MethodName)

            If targetMethod IsNot Nothing Then
                Try
                    ' The result is stored in a dependency property so other bindings can read it.
                    ' A method returning nothing stores Nothing.
                    Me.ReturnValue = targetMethod.Invoke(Me.TargetObject, parameters)
                Catch ex As Exception
                    ' Invoke wraps exceptions thrown by the target in TargetInvocationException,
                    ' and a wrong argument count raises TargetParameterCountException. Either is
                    ' traced and then rethrown to the event raiser.
                    Trace.WriteLine(ex)
                    Throw
                End Try
            End If
        End If
    End Sub

#End Region 'The event handler, gets called when event fires.

#Region "Return Value  and Parameter Dependency Property"

    Public Shared ReadOnly ReturnValueProperty As DependencyProperty = DependencyProperty.Register(NameOf(ReturnValue), GetType([Object]), GetType(EventMethodBinding), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ParameterProperty As DependencyProperty = DependencyProperty.Register(NameOf(Parameter), GetType([Object]), GetType(EventMethodBinding), New FrameworkPropertyMetadata(Nothing))

    Public Property ReturnValue As [Object]
        Get
            Return GetValue(EventMethodBinding.ReturnValueProperty)
        End Get
        Set(ByVal value As [Object])
            SetValue(EventMethodBinding.ReturnValueProperty, value)
        End Set
    End Property
    Public Property Parameter As [Object]
        Get
            Return GetValue(EventMethodBinding.ParameterProperty)
        End Get
        Set(ByVal value As [Object])
            SetValue(EventMethodBinding.ParameterProperty, value)
        End Set
    End Property

#End Region 'Return Value  and Parameter Dependency Property

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

    End Sub
End Class

#End Region ' Event Method Binding
