' Wraps a framework element so messages can mark it as focused through an attached HasFocus
' property. Setting HasFocus writes the flag on the element and on every logical ancestor reached
' through Parent. Reading it looks only at the element itself, so containers of a targeted element
' carry the same flag.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.AutomateWorks

Public Class Focusable
  Inherits DependencyObject
  Implements IFocusable

  Private ReadOnly _element As FrameworkElement

  Public ReadOnly Property Element As FrameworkElement
    Get
      Return _element
    End Get
  End Property

  Public Shared ReadOnly HasFocusProperty As DependencyProperty = DependencyProperty.RegisterAttached("HasFocus", GetType([Boolean]), GetType(Focusable), New FrameworkPropertyMetadata(Nothing))

  Public Shared Function GetHasFocus(element As DependencyObject) As [Boolean]
    If element Is Nothing Then
      Throw New ArgumentNullException("element")
    End If
    Return CType(element.GetValue(HasFocusProperty), [Boolean])
  End Function

  Public Shared Sub SetHasFocus(element As DependencyObject, value As [Boolean])
    If element Is Nothing Then
      Throw New ArgumentNullException("element")
    End If
    element.SetValue(HasFocusProperty, value)
  End Sub

  Friend Sub New(ByVal element As FrameworkElement)
    _element = element
  End Sub

  Public Property HasFocus As Boolean Implements IFocusable.HasFocus
    Get
      Return GetHasFocus(_element)
    End Get
    Set(value As Boolean)
      Dim parent As FrameworkElement = _element
      ' The walk stops at the logical root or at the first parent that is not a FrameworkElement.
      Do While parent IsNot Nothing
        SetHasFocus(parent, value)
        parent = TryCast(parent.Parent, FrameworkElement)
      Loop
    End Set
  End Property
End Class
