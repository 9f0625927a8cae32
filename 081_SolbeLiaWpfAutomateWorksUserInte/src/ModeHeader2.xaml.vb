' Declares dependency properties for a header control: an icon name, a stretch flag, header text
' and description text. Each CLR property only reads or writes its registered dependency property,
' so values from XAML, bindings and styles all go through the WPF property system.
Imports System.Windows.Media
Imports System.Windows

Partial Public Class ModeHeader2

    Public Shared ReadOnly IconToShowProperty As DependencyProperty = DependencyProperty.Register("IconToShow", GetType(String), GetType(HeaderSmall), New PropertyMetadata(Nothing))

    ''' <summary>
    ''' The wrapper adds no logic because XAML and bindings call SetValue directly and bypass this
    ''' property.
    ''' </summary>
    Public Property IconToShow() As String
        Get
            Return CStr(GetValue(IconToShowProperty))
        End Get
        Set(ByVal value As String)
            SetValue(IconToShowProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StretchProperty As DependencyProperty = DependencyProperty.Register("Stretch", GetType(Boolean), GetType(HeaderSmall), New PropertyMetadata(Nothing))
    Public Property Stretch() As Boolean
        Get
            Return CBool(GetValue(StretchProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(StretchProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Header and Description default to their own names as placeholder text until a value is
    ''' supplied, while IconToShow defaults to Nothing.
    ''' </summary>
    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(String), GetType(HeaderSmall), New PropertyMetadata("Header"))
    Public Property Header() As String
        Get
            Return CStr(GetValue(HeaderProperty))
        End Get
        Set(ByVal value As String)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescriptionProperty As DependencyProperty = DependencyProperty.Register("Description", GetType(String), GetType(HeaderSmall), New PropertyMetadata("Description"))
    Public Property Description() As String
        Get
            Return CStr(GetValue(DescriptionProperty))
        End Get
        Set(ByVal value As String)
            SetValue(DescriptionProperty, value)
        End Set
    End Property

End Class
