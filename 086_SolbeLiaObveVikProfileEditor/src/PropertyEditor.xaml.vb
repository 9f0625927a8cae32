' Labelled editor container whose Header text and LabelWidth can be set or bound in XAML; it adds
' no behaviour beyond these two dependency properties.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class PropertyEditor
    Inherits UserControl

    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(String), GetType(PropertyEditor), New FrameworkPropertyMetadata(String.Empty))
    ''' <summary>
    ''' The default is written as 100.0 because a metadata default must match the registered Double
    ''' type; an Integer 100 would make the registration fail.
    ''' </summary>
    Public Shared ReadOnly LabelWidthProperty As DependencyProperty = DependencyProperty.Register("LabelWidth", GetType(Double), GetType(PropertyEditor), New FrameworkPropertyMetadata(100.0))

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Property Header As String
        Get
            Return CStr(GetValue(HeaderProperty))
        End Get
        Set(ByVal value As String)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    Public Property LabelWidth As Double
        Get
            Return CDbl(GetValue(LabelWidthProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(LabelWidthProperty, value)
        End Set
    End Property
End Class
