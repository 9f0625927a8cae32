' Picks a data template by the item's runtime type name, or by a resource key for null items.
Imports System.Windows.Controls

Public Class TypeTemplateSelector
    Inherits DataTemplateSelector

    Public Property Templates As ArrayList


    Public Property NullTemplate As String

    Public Overrides Function SelectTemplate(item As Object, container As Windows.DependencyObject) As Windows.DataTemplate
        Dim element = TryCast(container, Windows.FrameworkElement)

        If item Is Nothing Then
            ' NullTemplate is a resource key, searched from the container up through its
            ' ancestors.
            Return TryCast(element.FindResource(NullTemplate), Windows.DataTemplate)

        Else
            For Each x As Object In Templates

                Dim tmpNewTemplate = TryCast(x, TypeTemplate)

                ' Compares the exact runtime type's short name, case-sensitively; the first
                ' matching entry wins, and entries of other types are skipped.
                If tmpNewTemplate IsNot Nothing AndAlso item.GetType.Name = tmpNewTemplate.Type Then
                    Return tmpNewTemplate.Template
                End If
            Next
        End If

        Return Nothing
    End Function
End Class
