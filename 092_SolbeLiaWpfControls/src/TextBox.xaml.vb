' Implements a WPF user control whose text, header, status flags and error description are
' dependency properties, so they can be bound, styled and animated. OnPropertyChanged watches for
' changes to Value and raises the bubbling ValueChanged routed event, letting a container react to
' edits in any of these controls through one handler. A preview left-button handler can open the
' control's own ContextMenu when OpenContextMenuUsingLeftButton is on. The CLR properties only
' forward to GetValue and SetValue.
Imports System.Windows.Input
Imports System.Windows

Partial Public Class TextBox

    ''' <summary>
    ''' The inner box binds Value with UpdateSourceTrigger=PropertyChanged, so every keystroke sets
    ''' it.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType([String]), GetType(TextBox), New FrameworkPropertyMetadata([String].Empty))
    ''' <summary>
    ''' Header and ErrorDescription default to an empty string and every Boolean flag defaults to
    ''' False, so a control that sets none of them shows no header text and no error state.
    ''' </summary>
    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType([String]), GetType(TextBox), New FrameworkPropertyMetadata([String].Empty))
    Public Shared ReadOnly IsContradictoryProperty As DependencyProperty = DependencyProperty.Register("IsContradictory", GetType([Boolean]), GetType(TextBox), New FrameworkPropertyMetadata(False))
    Public Shared ReadOnly IsConfigurationSpecificProperty As DependencyProperty = DependencyProperty.Register("IsConfigurationSpecific", GetType([Boolean]), GetType(TextBox), New FrameworkPropertyMetadata(False))
    Public Shared ReadOnly IsInvalidInThisContextProperty As DependencyProperty = DependencyProperty.Register("IsInvalidInThisContext", GetType([Boolean]), GetType(TextBox), New FrameworkPropertyMetadata(False))
    Public Shared ReadOnly ErrorDescriptionProperty As DependencyProperty = DependencyProperty.Register("ErrorDescription", GetType([String]), GetType(TextBox), New FrameworkPropertyMetadata([String].Empty))
    Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType([Boolean]), GetType(TextBox), New FrameworkPropertyMetadata(False))
    Public Shared ReadOnly OpenContextMenuUsingLeftButtonProperty As DependencyProperty = DependencyProperty.Register("OpenContextMenuUsingLeftButton", GetType([Boolean]), GetType(TextBox), New FrameworkPropertyMetadata(False))


    ''' <summary>
    ''' Bindings, styles and markup call GetValue and SetValue directly and skip this wrapper, so
    ''' logic added to Get or Set would not run for them; react to changes in OnPropertyChanged
    ''' instead.
    ''' </summary>
    Public Property Value As [String]
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(ByVal value As [String])
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Property Header As [String]
        Get
            Return GetValue(HeaderProperty)
        End Get
        Set(ByVal value As [String])
            SetValue(HeaderProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Same forwarding pattern as Value; GetValue returns Object, which VB converts to Boolean
    ''' here.
    ''' </summary>
    Public Property IsContradictory As Boolean
        Get
            Return GetValue(IsContradictoryProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsContradictoryProperty, value)
        End Set
    End Property

    Public Property IsConfigurationSpecific As Boolean
        Get
            Return GetValue(IsConfigurationSpecificProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsConfigurationSpecificProperty, value)
        End Set
    End Property

    Public Property IsInvalidInThisContext As Boolean
        Get
            Return GetValue(IsInvalidInThisContextProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsInvalidInThisContextProperty, value)
        End Set
    End Property

    Public Property ErrorDescription As [String]
        Get
            Return GetValue(ErrorDescriptionProperty)
        End Get
        Set(ByVal value As [String])
            SetValue(ErrorDescriptionProperty, value)
        End Set
    End Property

    Public Property IsReadOnly As Boolean
        Get
            Return GetValue(IsReadOnlyProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsReadOnlyProperty, value)
        End Set
    End Property

    Public Property OpenContextMenuUsingLeftButton As Boolean
        Get
            Return GetValue(OpenContextMenuUsingLeftButtonProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(OpenContextMenuUsingLeftButtonProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent loads the markup and creates the named inner elements, so it must run
    ''' before any code touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' WPF calls this for every dependency property on the control, inherited ones included, so the
    ''' check below keeps ValueChanged limited to changes of Value.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' Comparing with Is works because each registration is a single shared instance.
        If e.Property Is ValueProperty Then

#If TRACE Then
            ' Compiled only when TRACE is defined. It logs each change, which means each
            ' keystroke.
            Trace.WriteLine(String.Format("({0}) {1}={2}", Me.[GetType]().Name, e.[Property].Name, e.NewValue))
#End If

            ' Raised after the base call and only when the value actually changes; it bubbles up
            ' to containers.
            Me.RaiseEvent(New RoutedEventArgs(ValueChangedEvent))
        End If
    End Sub

    ''' <summary>
    ''' Because the strategy is Bubble, a handler on any ancestor receives ValueChanged from every
    ''' TextBox inside it, and e.Source tells which control raised it.
    ''' </summary>
    Public Shared ReadOnly ValueChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ValueChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(TextBox))
    ''' <summary>
    ''' The custom accessors store handlers in the routed event system, so AddHandler or Handles in
    ''' VB attach to the same route that RaiseEvent walks.
    ''' </summary>
    Public Custom Event ValueChanged As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ValueChangedEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ValueChangedEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            ' The sender argument is ignored; the routed args already carry the source.
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' ContextMenu must be set whenever this flag is on, or the handler throws. The press is not
    ''' marked handled, so the inner box still takes focus and places the caret.
    ''' </summary>
    Private Sub TextBox_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        ' With the flag off nothing happens here and the press proceeds normally.
        If OpenContextMenuUsingLeftButton Then
            ' The menu is placed against the whole control rather than the inner text box.
            Me.ContextMenu.PlacementTarget = Me
            ' Setting IsOpen to True shows the menu at once, placed by the menu's own Placement
            ' mode relative to the target set above.
            Me.ContextMenu.IsOpen = True
        End If
    End Sub

End Class
