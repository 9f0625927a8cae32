' Defines marker item types that share a Text property, plus ProgressHelper, which maps step
' counts linearly onto a Minimum–Maximum range. GetValue computes one position without state,
' while NextValue advances an internal counter on each call and clamps the result into the range.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Drawing.Spreadsheet
Imports DocumentFormat.OpenXml.Spreadsheet
Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik

  Public MustInherit Class FileNameItem
    Public Property Text As String
  End Class

  Public Class PlaceholderItem
    Inherits FileNameItem
  End Class

  Public Class ParentPlaceholderItem
    Inherits FileNameItem
  End Class

  Public Class StringItem
    Inherits FileNameItem
  End Class

  ''' <summary>
  ''' Helper class to provider arithmetic for progress reporting 
  ''' </summary>
  Public Class ProgressHelper
    Public Property Steps As Double
    Public Property Minimum As Double
    Public Property Maximum As Double

    Public Sub New(min As Double, max As Double, steps As Double)
      Me.Steps = steps
      Me.Minimum = min
      Me.Maximum = max
    End Sub

    ''' <summary>
    ''' Computes min + (max - min) * stepNumber / steps and clamps it, e.g. min 0, max 100, steps 4,
    ''' stepNumber 1 gives 25, and stepNumber 6 gives 150, clamped to 100.
    ''' </summary>
    Public Shared Function GetValue(min As Double, max As Double, steps As Double, stepNumber As Integer) As Double
      Dim value = min + (max - min) * (stepNumber / steps)

      ' NaN arises from 0/0, when steps and stepNumber are both zero, and is reported as max.
      If Double.IsNaN(value) Then
        Return max
      Else
        If value < min Then value = min
        If value > max Then value = max
        Return value
      End If

    End Function

    Dim _current As Double = 0
    ''' <summary>
    ''' The counter stops once it reaches Steps, so calls after the last step keep returning
    ''' Maximum; with Steps 4 and range 0–100 successive calls give 25, 50, 75, 100, 100.
    ''' </summary>
    Public Function NextValue() As Double
      If _current >= Me.Steps Then
        _current = Me.Steps
      Else
        _current += 1
      End If
      Dim value = Me.Minimum + (Me.Maximum - Me.Minimum) * (_current / Me.Steps)
      If value < Minimum Then
        value = Minimum
      End If
      If value > Maximum Then
        value = Maximum
      End If
      Return value
    End Function

  End Class

End Namespace
