' Adds a string Header dependency property to the Button partial class so that markup can bind and
' display it.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class Button

    ''' <summary>
    ''' The default is Nothing, not an empty string, so an unset Header reads back as Nothing
    ''' through the wrapper.
    ''' </summary>
    Public Shared ReadOnly HeaderProperty As DependencyProperty = _
        DependencyProperty.Register("Header", GetType(String), GetType(Button), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public Property Header() As String
        Get
            Return CStr(GetValue(HeaderProperty))
        End Get
        Set(ByVal value As String)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    Private Sub Button_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
    End Sub

End Class
