' Lets XAML use BooleanInverterConverter inline as a markup extension. Each use creates a new
' instance.
Option Explicit On
Option Strict On


Imports System.Windows.Markup

Public Class BooleanInverterConverterExtension
  Inherits MarkupExtension

  Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
    Return New BooleanInverterConverter
  End Function


End Class
