Imports System.Windows.Markup
Imports SolbeLia.Interfaces.ObveVik.CopyMode

''' <summary>
''' Provides access to CopyOperation enumeration values from XAML
''' </summary>
Public Class CopyOperationExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Creates a new instance of CopyOperationExtension
    ''' </summary>
    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Gets the set of available CopyOperation values
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        ' Returns a new array of every CopyOperation value, ordered by underlying number, so
        ' XAML can use it as an items source.
        Return [Enum].GetValues(GetType(CopyOperation))
    End Function
End Class
