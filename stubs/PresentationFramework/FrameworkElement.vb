' Stands in for System.Windows.FrameworkElement and FrameworkPropertyMetadata of WPF's PresentationFramework where
' the runtime has no WPF (Mono), as shells: an element has a name and, as no element can be added to another here,
' no logical parent; the metadata is WindowsBase's PropertyMetadata with the framework's constructors (its framework
' options, such as inheritance and layout flags, have no effect without WPF).
Namespace System.Windows

    Public Class FrameworkElement
        Inherits UIElement

        Public Property Name As String = String.Empty

        Public ReadOnly Property Parent As DependencyObject
            Get
                Return Nothing
            End Get
        End Property

    End Class

    Public Class FrameworkPropertyMetadata
        Inherits PropertyMetadata

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(defaultValue As Object)
            MyBase.New(defaultValue)
        End Sub

        Public Sub New(propertyChangedCallback As PropertyChangedCallback)
            MyBase.New(propertyChangedCallback)
        End Sub

        Public Sub New(defaultValue As Object, propertyChangedCallback As PropertyChangedCallback)
            MyBase.New(defaultValue, propertyChangedCallback)
        End Sub

        Public Sub New(propertyChangedCallback As PropertyChangedCallback, coerceValueCallback As CoerceValueCallback)
            MyBase.New()
            Me.PropertyChangedCallback = propertyChangedCallback
            Me.CoerceValueCallback = coerceValueCallback
        End Sub

    End Class

End Namespace
