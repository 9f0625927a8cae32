' Maps True and False to the two Double values set on it.
Imports System.Windows

Public Class BooleanToDoubleConverter
    Inherits TypedBooleanConverter(Of Double)
End Class
