' A DatePicker subclass that collapses the PART_Button part of its template after the template is
' applied.
Imports System.Windows
Imports System.Windows.Controls

Public Class CustomDatePicker2
    Inherits DatePicker

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        Dim button As UIElement = DirectCast(Template.FindName("PART_Button", Me), UIElement)
        If button IsNot Nothing Then
            ' Collapsed also gives up the button's layout space, unlike Hidden.
            button.Visibility = Visibility.Collapsed
        End If
    End Sub

End Class
