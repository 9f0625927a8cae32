' Date picker that collapses its calendar button, the template part PART_Button, each time a
' template is applied.
Imports System.Windows
Imports System.Windows.Controls

Public Class CustomDatePicker
    Inherits DatePicker

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        Dim partButton As UIElement = CType(Template.FindName("PART_Button", Me), UIElement)
        If partButton IsNot Nothing Then
            partButton.Visibility = Visibility.Collapsed
        End If
    End Sub
End Class
