Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' An icon chosen by name (IconName, e.g. "ResultTab"). IconName is also an attached property,
''' so markup can set it on another element such as a button.
''' </summary>
Partial Public Class Icon
    Inherits UserControl

    Public Shared ReadOnly IconNameProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("IconName", GetType(String), GetType(Icon), New PropertyMetadata(Nothing))

    Public Shared Function GetIconName(ByVal element As DependencyObject) As String
        Return CStr(element.GetValue(IconNameProperty))
    End Function

    Public Shared Sub SetIconName(ByVal element As DependencyObject, ByVal value As String)
        element.SetValue(IconNameProperty, value)
    End Sub

    Public Property IconName As String
        Get
            Return GetIconName(Me)
        End Get
        Set(value As String)
            SetIconName(Me, value)
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
