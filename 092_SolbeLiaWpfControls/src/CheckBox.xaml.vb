' A check box control whose checked state, header, tooltip, error text and state flags are all
' dependency properties, so markup and data bindings can drive them. Each CLR property is only a
' wrapper over GetValue and SetValue on its registered field, so a binding and code that uses the
' property see one shared value. Every flag defaults to False and every string defaults to empty.
Imports System.Windows

Public Class CheckBox

    ''' <summary>
    ''' Registered as a separate string property on this class, and empty by default rather than
    ''' Nothing.
    ''' </summary>
    Public Shared ReadOnly TooltipProperty As DependencyProperty = _
        DependencyProperty.Register("Tooltip", GetType(String), GetType(CheckBox), _
            New FrameworkPropertyMetadata(String.Empty))

    ''' <summary>
    ''' Typed as a plain Boolean, so this property has only two states and cannot hold an
    ''' indeterminate Nothing.
    ''' </summary>
    Public Shared ReadOnly IsCheckedProperty As DependencyProperty = _
        DependencyProperty.Register("IsChecked", GetType(Boolean), GetType(CheckBox), _
            New FrameworkPropertyMetadata(False))

    Public Shared ReadOnly HeaderProperty As DependencyProperty = _
        DependencyProperty.Register("Header", GetType(String), GetType(CheckBox), _
            New FrameworkPropertyMetadata(String.Empty))

    ''' <summary>
    ''' IsContradictory, IsConfigurationSpecific and IsInvalidInThisContext are independent flags
    ''' that all default to False; the code here never combines them, so any effect they have comes
    ''' only through bindings.
    ''' </summary>
    Public Shared ReadOnly IsContradictoryProperty As DependencyProperty = _
        DependencyProperty.Register("IsContradictory", GetType(Boolean), GetType(CheckBox), _
            New FrameworkPropertyMetadata(False))

    Public Shared ReadOnly IsConfigurationSpecificProperty As DependencyProperty = _
        DependencyProperty.Register("IsConfigurationSpecific", GetType(Boolean), GetType(CheckBox), _
            New FrameworkPropertyMetadata(False))

    Public Shared ReadOnly IsInvalidInThisContextProperty As DependencyProperty = _
        DependencyProperty.Register("IsInvalidInThisContext", GetType(Boolean), GetType(CheckBox), _
            New FrameworkPropertyMetadata(False))

    ''' <summary>
    ''' Empty by default, so an unset description reads back as "" and not as Nothing.
    ''' </summary>
    Public Shared ReadOnly ErrorDescriptionProperty As DependencyProperty = _
        DependencyProperty.Register("ErrorDescription", GetType(String), GetType(CheckBox), _
            New FrameworkPropertyMetadata(String.Empty))

    Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty = _
        DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(CheckBox), _
            New FrameworkPropertyMetadata(False))

    ''' <summary>
    ''' InitializeComponent loads the control's markup and must run before any of its named elements
    ''' are used.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub

#Region " Properties "

    Public Property Tooltip() As String
        Get
            Return CStr(GetValue(TooltipProperty))
        End Get
        Set(ByVal value As String)
            SetValue(TooltipProperty, value)
        End Set
    End Property

    Public Property IsChecked() As Boolean
        Get
            ' The registration fixes the type to Boolean with a False default, so CBool here
            ' always receives a Boolean and cannot fail.
            Return CBool(GetValue(IsCheckedProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsCheckedProperty, value)
        End Set
    End Property

    Public Property Header() As String
        Get
            Return CStr(GetValue(HeaderProperty))
        End Get
        Set(ByVal value As String)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    Public Property IsContradictory() As Boolean
        Get
            Return CBool(GetValue(IsContradictoryProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsContradictoryProperty, value)
        End Set
    End Property

    Public Property IsConfigurationSpecific() As Boolean
        Get
            Return CBool(GetValue(IsConfigurationSpecificProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsConfigurationSpecificProperty, value)
        End Set
    End Property

    Public Property IsInvalidInThisContext() As Boolean
        Get
            Return CBool(GetValue(IsInvalidInThisContextProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsInvalidInThisContextProperty, value)
        End Set
    End Property

    Public Property ErrorDescription() As String
        Get
            Return CStr(GetValue(ErrorDescriptionProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ErrorDescriptionProperty, value)
        End Set
    End Property

    Public Property IsReadOnly() As Boolean
        Get
            Return CBool(GetValue(IsReadOnlyProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsReadOnlyProperty, value)
        End Set
    End Property

#End Region

End Class
