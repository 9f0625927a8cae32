' Passes bound values through unchanged while carrying a DataSets element as a dependency
' property. Deriving from DependencyObject is what lets DataSets be the target of a binding or be
' set in markup; Convert returns its input as is and ConvertBack sends Binding.DoNothing.
Imports System.Xml.Linq
Imports System.Windows

''' <summary>
''' Macro converter
''' </summary>
Public Class TestConverter
    Inherits DependencyObject
    Implements System.Windows.Data.IValueConverter

    ''' <summary>
    ''' Specifies XElement with datasets
    ''' </summary>
    Public Shared ReadOnly DataSetsProperty As DependencyProperty =
        DependencyProperty.Register("DataSets",
                                    GetType(XElement),
                                    GetType(TestConverter),
                                    New FrameworkPropertyMetadata(Nothing))

    Public Function Convert(
        ByVal value As Object,
        ByVal targetType As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object Implements System.Windows.Data.IValueConverter.Convert
        Return value
    End Function

    Public Function ConvertBack(
        ByVal value As Object,
        ByVal targetType As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return System.Windows.Data.Binding.DoNothing
    End Function

    ''' <summary>
    ''' The CLR wrapper only forwards to GetValue and SetValue, so bindings and direct assignments
    ''' see the same stored value; the registered default is Nothing.
    ''' </summary>
    Public Property DataSets() As XElement
        Get
            Return CType(Me.GetValue(DataSetsProperty), XElement)
        End Get
        Set(ByVal value As XElement)
            Me.SetValue(DataSetsProperty, value)
        End Set
    End Property

End Class
