' Moves parameter elements up or down among their XML siblings, taking the element from the
' clicked button's data context. Each move inserts a deep copy beside the neighbouring sibling and
' then removes the original.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ParameterColumnOrderEditor

    Private Sub MoveUpButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim parameter As XElement = DirectCast(DirectCast(sender, Button).DataContext, XElement)
        ' The copy is inserted and the original removed, so after a move the element is a new
        ' object rather than the one the button was bound to.
        Dim temp As XElement = New XElement(parameter)
        Dim elementQuery = parameter.ElementsBeforeSelf
        ' Nothing moves at the first sibling. Otherwise the copy goes before the previous sibling,
        ' so the third of three becomes the second.
        If Not elementQuery Is Nothing AndAlso elementQuery.Count > 0 Then
            parameter.ElementsBeforeSelf.Last.AddBeforeSelf(temp)
            parameter.Remove()
        End If
    End Sub

    Private Sub MoveDownButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim parameter As XElement = DirectCast(DirectCast(sender, Button).DataContext, XElement)
        Dim temp As XElement = New XElement(parameter)
        Dim elementQuery = parameter.ElementsAfterSelf
        ' Nothing moves at the last sibling.
        If Not elementQuery Is Nothing AndAlso elementQuery.Count > 0 Then
            parameter.ElementsAfterSelf.First.AddAfterSelf(temp)
            parameter.Remove()
        End If
    End Sub

End Class
