' Lets markup call a method when a routed event fires on an element. An EventMethodBinding
' instance is stored on the element through the attached EventBinding property, which makes that
' element its event source and binds the instance's DataContext to the element's DataContext.
' Whenever both the source and Event are set, a handler is attached to that routed event, and
' changing either one first detaches the old handler. On each event the handler looks up
' MethodName by reflection on TargetObject, calls it with Parameter as its only argument when
' Parameter is set, and stores the result in ReturnValue.
#Region " Imports "

Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Data

#End Region ' Imports

''' <summary>
''' Exposes a method which is called when a routed event is raise on the source object.
''' </summary>
Public Class EventMethodBinding

    Inherits FrameworkElement


#Region " Declarations "


    ''' <summary>
    ''' The host element; it changes only through EventSource, so the event handler moves with it.
    ''' </summary>
    Private _eventSource As UIElement

    ''' <summary>
    ''' A plain field, not a dependency property, so Event can be set in markup but cannot be bound.
    ''' </summary>
    Private _event As RoutedEvent

    ''' <summary>
    ''' Read at each event rather than cached, so a later change takes effect on the next event.
    ''' </summary>
    Private _methodName As String


#End Region ' Declarations


#Region " Events "


#End Region ' Events


#Region " Properties "

    ''' <summary>
    ''' Specifies a dependency whose value is set to <see cref="EventMethodBinding"/>.
    ''' </summary>
    Public Shared ReadOnly EventBindingProperty As DependencyProperty = DependencyProperty.RegisterAttached("EventBinding", _
                                                                                                GetType(EventMethodBinding), _
                                                                                                GetType(EventMethodBinding), _
                                                                                                New PropertyMetadata(Nothing, AddressOf OnEventBindingChanged))

    ''' <summary>
    ''' Gets a value of <see cref="EventBindingProperty"/>.
    ''' </summary>   
    ''' <param name="element">If element is null.</param>
    Public Shared Function GetEventBinding(ByVal element As DependencyObject) As EventMethodBinding

        If element Is Nothing Then Throw New ArgumentNullException("element")
        Return CType(element.GetValue(EventMethodBinding.EventBindingProperty), EventMethodBinding)

    End Function

    ''' <summary>
    ''' Setting a different instance, or Nothing, runs OnEventBindingChanged, which moves the event
    ''' subscription from the old instance to the new one.
    ''' </summary>
    Public Shared Sub SetEventBinding(ByVal element As DependencyObject, ByVal value As EventMethodBinding)

        If element Is Nothing Then Throw New ArgumentNullException("element")
        element.SetValue(EventMethodBinding.EventBindingProperty, value)

    End Sub


#Region " Changed Callbacks "

    ''' <summary>
    ''' Handles changes to the <see cref="EventBindingProperty"/> property.
    ''' </summary>
    Private Shared Sub OnEventBindingChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        ' The host is cast with CType, so attaching to a DependencyObject that is not a UIElement
        ' throws InvalidCastException.
        If e.NewValue IsNot Nothing Then

            Dim methodBinding As EventMethodBinding = CType(e.NewValue, EventMethodBinding)
            methodBinding.EventSource = CType(d, UIElement)

            ' Binding to the host's DataContext lets bindings on TargetObject or Parameter that
            ' name no source resolve against the host's data.
            Dim b As New Binding("DataContext")
            b.Source = d

            methodBinding.SetBinding(FrameworkElement.DataContextProperty, b)

        End If

        ' Clearing the old instance's source detaches its handler; its DataContext binding to the
        ' previous host stays in place.
        If e.OldValue IsNot Nothing Then

            Dim methodBinding As EventMethodBinding = CType(e.OldValue, EventMethodBinding)
            methodBinding.EventSource = Nothing

        End If

    End Sub

#End Region ' Changed Callbacks


    ''' <summary>
    ''' The handler is detached before the field changes so that it is removed from the element it
    ''' was added to; it is attached again only when Event is also known.
    ''' </summary>
    Private Property EventSource() As UIElement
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

    ''' <summary>
    ''' Mirrors EventSource, so Event and the host may be set in either order; the handler is
    ''' attached once both are non-null.
    ''' </summary>
    Public Property [Event]() As RoutedEvent
        Get
            Return Me._event
        End Get
        Set(ByVal value As RoutedEvent)

            If Me._eventSource IsNot Nothing AndAlso Me._event IsNot Nothing Then
                Me.DetachEventHandlersFrom(Me._eventSource, Me._event)
            End If

            Me._event = value

            If Me._eventSource IsNot Nothing AndAlso Me._event IsNot Nothing Then
                Me.AttachEventHandlersTo(Me._eventSource, Me._event)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Specifies an object on which <see cref="MethodName"/> would be invoked.
    ''' </summary>
    Public Shared ReadOnly TargetObjectProperty As DependencyProperty = DependencyProperty.Register("TargetObject", GetType(Object), GetType(EventMethodBinding), _
                                                                                            New FrameworkPropertyMetadata(Nothing))
    Public Property TargetObject() As Object
        Get
            Return Me.GetValue(EventMethodBinding.TargetObjectProperty)
        End Get
        Set(ByVal value As Object)
            Me.SetValue(EventMethodBinding.TargetObjectProperty, value)
        End Set
    End Property

    Public Property MethodName() As String
        Get
            Return Me._methodName
        End Get
        Set(ByVal value As String)
            Me._methodName = value
        End Set
    End Property

#End Region ' Properties


#Region " Methods "


    ''' <summary>
    ''' Attaches event handlers to the source object that handle the event to which this object is being bound.
    ''' </summary>
    ''' <param name="eventSource">Source object.</param>
    ''' <param name="event">The event that this object is bound to.</param>
    ''' <remarks></remarks>
    Private Sub AttachEventHandlersTo(ByVal eventSource As UIElement, ByVal [event] As RoutedEvent)

        If eventSource Is Nothing Then Throw New ArgumentNullException("eventSource")
        If [event] Is Nothing Then Throw New InvalidOperationException("Event==NULL")
        ' Registered without handledEventsToo, so events already marked handled by an earlier
        ' handler never reach HandleEvent.
        eventSource.AddHandler([event], New RoutedEventHandler(AddressOf Me.HandleEvent))

    End Sub

    ''' <summary>
    ''' Detaches event handlers from the source object.
    ''' </summary>
    ''' <param name="eventSource">Source object.</param>
    ''' <param name="event">The event that this object is bound to.</param>
    ''' <remarks></remarks>
    Private Sub DetachEventHandlersFrom(ByVal eventSource As UIElement, ByVal [event] As RoutedEvent)

        If eventSource Is Nothing Then Throw New ArgumentNullException("eventSource")
        If [event] Is Nothing Then Throw New InvalidOperationException("Event==NULL")
        ' A new delegate is created here, and RemoveHandler still finds the attached one because
        ' delegates with the same target and method compare equal.
        eventSource.RemoveHandler([event], New RoutedEventHandler(AddressOf Me.HandleEvent))

    End Sub

    ''' <summary>
    ''' Handles the event on which this instance is bound.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub HandleEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Trace.WriteLine(String.Format("Handling Event {0} from {1}", Me.Event, Me.EventSource))

        ' With no target the event is ignored before MethodName is used.
        If Me.TargetObject Is Nothing Then Exit Sub

        ' Parameter Nothing means a call with no arguments; otherwise it is the only argument,
        ' e.g. Parameter 5 calls Method(5). A parameter count that does not match makes Invoke
        ' throw.
        Dim methodParameters() As Object = New Object() {}
        If Me.Parameter IsNot Nothing Then
            methodParameters = New Object() {Me.Parameter}
        End If

        ' GetMethod(String) finds only public methods, throws ArgumentNullException for a Nothing
        ' name and AmbiguousMatchException for an overloaded one.
        Dim method As Reflection.MethodInfo = Me.TargetObject.GetType.GetMethod(Me.MethodName)
        ' A name that is not found is ignored silently.
        If method Is Nothing Then Exit Sub

        Try
            ' Exceptions from the called method arrive wrapped in TargetInvocationException; they
            ' are traced, then rethrown to the code that raised the event.
            Me.ReturnValue = method.Invoke(Me.TargetObject, methodParameters)
        Catch ex As Exception
            Trace.WriteLine(ex)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Overwritten on every successful call, so a binding on it sees the latest result.
    ''' </summary>
    Public Shared ReadOnly ReturnValueProperty As DependencyProperty = DependencyProperty.Register("ReturnValue", GetType(Object), GetType(EventMethodBinding), New FrameworkPropertyMetadata(Nothing))
    Public Property ReturnValue() As Object
        Get
            Return Me.GetValue(EventMethodBinding.ReturnValueProperty)
        End Get
        Set(ByVal value As Object)
            Me.SetValue(EventMethodBinding.ReturnValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ParameterProperty As DependencyProperty = DependencyProperty.Register("Parameter", GetType(Object), GetType(EventMethodBinding), New FrameworkPropertyMetadata(Nothing))
    Public Property Parameter() As Object
        Get
            Return Me.GetValue(EventMethodBinding.ParameterProperty)
        End Get
        Set(ByVal value As Object)
            Me.SetValue(EventMethodBinding.ParameterProperty, value)
        End Set
    End Property

#End Region ' Methods


#Region " Overrided "

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)

        MyBase.OnPropertyChanged(e)

    End Sub

#End Region ' Overrided

End Class
