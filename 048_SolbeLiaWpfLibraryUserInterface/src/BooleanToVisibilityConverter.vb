' Maps True and False to the two Visibility values set on it.
Imports System.Windows

Public Class BooleanToVisibilityConverter
    Inherits TypedBooleanConverter(Of Visibility)
End Class
