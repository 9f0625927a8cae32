' Declares a RadioButton user control whose checked state, header text and group name are
' dependency properties, so they can be bound and styled from XAML. Each CLR property only wraps
' GetValue and SetValue on its registered field, so bindings and direct sets share one stored
' value. It also registers a bubbling ValueChanged routed event.
Imports System.Windows

Partial Public Class RadioButton

  Public Shared ReadOnly IsCheckedProperty As DependencyProperty = DependencyProperty.Register("IsChecked",
                                                                                             GetType(Boolean),
                                                                                             GetType(RadioButton),
                                                                                             New FrameworkPropertyMetadata(Nothing))
  Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header",
                                                                                            GetType(String),
                                                                                            GetType(RadioButton),
                                                                                            New FrameworkPropertyMetadata(String.Empty))

  Public Shared ReadOnly GroupNameProperty As DependencyProperty = DependencyProperty.Register("GroupName",
                                                                                              GetType(String),
                                                                                              GetType(RadioButton),
                                                                                              New FrameworkPropertyMetadata(String.Empty))

  ''' <summary>
  ''' Bubbling lets a parent element handle ValueChanged for every RadioButton inside it with one
  ''' handler.
  ''' </summary>
  Public Shared ReadOnly ValueChangedEvent As RoutedEvent =
      EventManager.RegisterRoutedEvent("ValueChanged", RoutingStrategy.Bubble,
      GetType(System.Windows.RoutedEventHandler), GetType(RadioButton))

  ''' <summary>
  ''' The accessors pass handlers to the element's routed event system, so handlers attached in XAML
  ''' and in code share the same list.
  ''' </summary>
  Public Custom Event ValueChanged As RoutedEventHandler
    AddHandler(value As RoutedEventHandler)
      Me.AddHandler(ValueChangedEvent, value)
    End AddHandler
    RemoveHandler(value As RoutedEventHandler)
      Me.RemoveHandler(ValueChangedEvent, value)
    End RemoveHandler
    RaiseEvent(sender As Object, e As RoutedEventArgs)
      ' The sender argument is not used; the routed args carry the source as the event travels up
      ' the tree.
      Me.RaiseEvent(e)
    End RaiseEvent
  End Event

  Public Property IsChecked As Boolean
    Get
      Return CBool(GetValue(IsCheckedProperty))
    End Get
    Set(value As Boolean)
      SetValue(IsCheckedProperty, value)
    End Set
  End Property

  Public Property Header As String
    Get
      Return CStr(GetValue(HeaderProperty))
    End Get
    Set(value As String)
      SetValue(HeaderProperty, value)
    End Set
  End Property

  Public Property GroupName As String
    Get
      Return CStr(GetValue(GroupNameProperty))
    End Get
    Set(value As String)
      SetValue(GroupNameProperty, value)
    End Set
  End Property
End Class
