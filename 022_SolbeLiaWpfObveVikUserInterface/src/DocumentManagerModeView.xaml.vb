' Content control that adds a VerticalScrollBarVisibility dependency property defaulting to Auto,
' so XAML, styles or bindings can set it.
Imports System.Windows
Imports System.Windows.Controls

Public Class DocumentManagerModeView : Inherits ContentControl
    ''' <summary>
    ''' NameOf keeps the registered name in step with the wrapper property. XAML and bindings call
    ''' GetValue and SetValue directly and skip the wrapper.
    ''' </summary>
    Public Shared ReadOnly VerticalScrollBarVisibilityProperty As DependencyProperty = DependencyProperty.Register(NameOf(VerticalScrollBarVisibility), GetType(ScrollBarVisibility), GetType(DocumentManagerModeView), New PropertyMetadata(ScrollBarVisibility.Auto))

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property VerticalScrollBarVisibility As ScrollBarVisibility
        Get
            Return CType(GetValue(VerticalScrollBarVisibilityProperty), ScrollBarVisibility)
        End Get
        Set(value As ScrollBarVisibility)
            SetValue(VerticalScrollBarVisibilityProperty, value)
        End Set
    End Property
End Class
