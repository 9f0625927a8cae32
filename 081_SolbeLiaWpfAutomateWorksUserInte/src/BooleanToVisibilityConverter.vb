' Maps Booleans to the Visibility values set in ValueWhenTrue and ValueWhenFalse.
Option Explicit On
Option Strict On

Imports System.Windows


Public Class BooleanToVisibilityConverter
  Inherits TypedBooleanConverter(Of Visibility)
End Class
