' Base for markup extensions that bind a XAML property to a workbook range. Each use creates a
' fresh Range for the target element through the derived CreateRange. It then returns a two-way
' binding to that range's Value, carrying the range's validation rules and converter.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Markup


Public MustInherit Class RangeExtension

  Inherits MarkupExtension

  Protected Sub New()
    ' This constructor is used for XAML purpose
  End Sub

  Protected Sub New(ByVal rangeName As String)
    Me._rangeName = rangeName
  End Sub

  Protected Sub New(ByVal rangeName As String, ByVal indirect As Boolean)
    Me._rangeName = rangeName
    Me.Indirect = indirect
  End Sub

  Protected MustOverride Function CreateRange(ByVal targetObject As FrameworkElement) As Range

  Private _rangeName As String

  <ConstructorArgument("rangeName")>
  Public Property RangeName As String
    Get
      Return Me._rangeName
    End Get
    Set(ByVal value As String)
      Me._rangeName = value
    End Set
  End Property

  <ConstructorArgument("indirect")>
  Public Property Indirect As Boolean

  ''' <summary>
  ''' Returns Nothing wherever the target is not a FrameworkElement, so such a property is left
  ''' without a binding.
  ''' </summary>
  Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
    Dim targetProvier As IProvideValueTarget = CType(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)

    If targetProvier Is Nothing Then
      Return Nothing
    End If

    Dim targetObject As FrameworkElement = TryCast(targetProvier.TargetObject, FrameworkElement)

    If targetObject Is Nothing Then
      Return Nothing
    End If

    Dim range As Range = Me.CreateRange(targetObject)
    Dim binding As New Binding("Value")

    binding.Mode = BindingMode.TwoWay
    ' Default defers to the target property's own update trigger, for example LostFocus for
    ' TextBox.Text.
    binding.UpdateSourceTrigger = UpdateSourceTrigger.Default
    binding.Source = range

    ' Rules are copied one by one because Binding.ValidationRules is a read-only collection
    ' property.
    For Each validationRule As ValidationRule In range.ValidationRules
      binding.ValidationRules.Add(validationRule)
    Next

    binding.Converter = range.Converter

    ' The binding's own ProvideValue attaches it to the target and returns the expression the XAML
    ' parser assigns.
    Return binding.ProvideValue(serviceProvider)
  End Function
End Class
