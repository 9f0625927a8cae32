' WPF value converter that turns a message presenter into a new 16x16 icon element picked by its
' Severity; it works in one direction only.
Imports System.Windows.Data

Imports SolbeLia.Interfaces.AutomateWorks

Public Class MessageIconConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim message = TryCast(value, IMessagePresenter)
        If message Is Nothing Then
            ' Binding.DoNothing leaves the target unchanged when the bound value is Nothing or not
            ' an IMessagePresenter.
            Return Binding.DoNothing
        End If
        Select Case message.Severity
            Case Severity.Information
                Return New Icons.MessageIcon16x16
            Case Severity.Warning
                Return New Icons.WarningIcon16x16
            Case Severity.Error
                Return New Icons.ErrorIcon16x16
            Case Severity.SeriousWarning
                Return New Icons.SeriousWarningIcon16x16
        End Select
        ' Any Severity value not matched above falls back to the warning icon.
        Return New Icons.WarningIcon16x16
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
