' Header control with four dependency properties (icon name, stretch flag, header text and
' description text) that XAML can bind or style. Each CLR property only reads or writes its
' registered dependency property, so values set through bindings and values set from code end up
' in the same store.
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for ModeHeader.xaml
''' </summary>
Public Class ModeHeader
  Inherits UserControl

  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Shared ReadOnly IconToShowProperty As DependencyProperty = DependencyProperty.Register("IconToShow", GetType(String), GetType(ModeHeader), New PropertyMetadata(Nothing))
  Public Shared ReadOnly StretchProperty As DependencyProperty = DependencyProperty.Register("Stretch", GetType(Boolean), GetType(ModeHeader), New PropertyMetadata(Nothing))
  ''' <summary>
  ''' Header and Description show their own names as placeholder text until a value is given.
  ''' </summary>
  Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(String), GetType(ModeHeader), New PropertyMetadata("Header"))
  Public Shared ReadOnly DescriptionProperty As DependencyProperty = DependencyProperty.Register("Description", GetType(String), GetType(ModeHeader), New PropertyMetadata("Description"))

  ''' <summary>
  ''' The wrappers hold no logic because WPF bindings and styles set the dependency property
  ''' directly and never call these accessors.
  ''' </summary>
  Public Property IconToShow As String
    Get
      Return CStr(MyBase.GetValue(IconToShowProperty))
    End Get
    Set(value As String)
      MyBase.SetValue(IconToShowProperty, value)
    End Set
  End Property

  Public Property Stretch As Boolean
    Get
      Return CBool(MyBase.GetValue(StretchProperty))
    End Get
    Set(value As Boolean)
      MyBase.SetValue(StretchProperty, value)
    End Set
  End Property

  Public Property Header As String
    Get
      Return CStr(MyBase.GetValue(HeaderProperty))
    End Get
    Set(value As String)
      MyBase.SetValue(HeaderProperty, value)
    End Set
  End Property

  Public Property Description As String
    Get
      Return CStr(MyBase.GetValue(DescriptionProperty))
    End Get
    Set(value As String)
      MyBase.SetValue(DescriptionProperty, value)
    End Set
  End Property
End Class
