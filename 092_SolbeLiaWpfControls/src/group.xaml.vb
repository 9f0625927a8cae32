' Adds one Header string dependency property, defaulting to Nothing, so markup and bindings can
' set a header on this class.
Imports System.Windows

Partial Public Class FancyGroupPanel
    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(String), GetType(FancyGroupPanel), New FrameworkPropertyMetadata(Nothing))
    Public Property Header As String
            Get
                Return CStr(Me.GetValue(HeaderProperty))
            End Get
            Set(ByVal value As String)
                Me.SetValue(HeaderProperty, value)
            End Set
    End Property

End Class
