Imports System.Windows

''' <summary>
''' An boolean to visibility converter.
''' </summary>
Public Class BooleanToVisibilityConverter
    Inherits TypedBooleanConverter(Of Visibility)

End Class
