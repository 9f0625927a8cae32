Imports System.Windows

''' <summary>
''' Custom Type Boolean To Visibility Converter
''' </summary>
''' <remarks></remarks>
Public Class BooleanToVisibilityConverter
    Inherits TypedBooleanConverter(Of Visibility)

End Class
