Imports System.Windows.Markup
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Provides access to NumberGeneratorMode enumeration values from XAML
''' </summary>
Public Class NumberGeneratorModeExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Creates a new instance of NumberGeneratorModeExtension
    ''' </summary>
    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Gets the set of available NumberGeneratorMode values
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        ' Returns a new array of every NumberGeneratorMode value, ordered by underlying
        ' number, so XAML can use it as an items source.
        Return [Enum].GetValues(GetType(NumberGeneratorMode))
    End Function
End Class
