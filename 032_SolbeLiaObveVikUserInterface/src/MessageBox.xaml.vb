' Exposes a header and a message string as dependency properties, so the XAML half of this partial
' class can bind to them. The plain properties simply read and write those values.
Imports System.Windows

Partial Public Class MessageBox

    ''' <summary>
    ''' Wrapped CLR property
    ''' </summary>
    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(System.String), GetType(MessageBox), New FrameworkPropertyMetadata())

    ''' <summary>
    ''' Wrapped CLR property
    ''' </summary>
    Public Shared ReadOnly MessageProperty As DependencyProperty = DependencyProperty.Register("Message", GetType(System.String), GetType(MessageBox), New FrameworkPropertyMetadata())

    ''' <summary>
    ''' Unset values come back as Nothing, since the registered metadata supplies no default.
    ''' </summary>
    Public Property Header() As String
        Get
            Return CType(GetValue(HeaderProperty), System.String)
        End Get
        Set(value As String)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Header, backed by MessageProperty.
    ''' </summary>
    Public Property Message() As String
        Get
            Return CType(GetValue(MessageProperty), System.String)
        End Get
        Set(value As String)
            SetValue(MessageProperty, value)
        End Set
    End Property
End Class
