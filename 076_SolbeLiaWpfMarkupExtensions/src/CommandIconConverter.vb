' A value converter whose attribute declares a mapping from a command presenter to a UI element.
' Both directions return Binding.DoNothing, so a binding that uses it always keeps its target's
' current value.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports SolbeLia.Interfaces.Application

<ValueConversion(GetType(ICommandPresenter), GetType(UIElement))> _
Friend Class CommandIconConverter
    Implements IValueConverter

#Region "Methods"

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return Binding.DoNothing
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

#End Region

End Class
