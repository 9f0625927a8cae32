' Picks a DataTemplate for an input mode item by its concrete type, looking each template up by
' key from the container's resources.
Imports System.Windows
Imports System.Windows.Controls

Public Class InputModeItemTemplateSelector2
    Inherits DataTemplateSelector

    Sub New()

    End Sub

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

        Dim element = TryCast(container, System.Windows.FrameworkElement)

        ' Anything that is not an InputModeItem, or that has no FrameworkElement container, falls
        ' through to Nothing, and WPF then uses its default template.
        If element IsNot Nothing AndAlso item IsNot Nothing AndAlso TypeOf item Is SolbeLia.ObveVik.InputModeItem Then

            Dim templateItem = CType(item, SolbeLia.ObveVik.InputModeItem)

            ' Subtypes are tested in this order, and an InputModeItem that matches none of the
            ' three also gets Nothing.
            If TypeOf templateItem Is SolbeLia.ObveVik.BomModeItem Then

                ' FindResource throws when the key is absent from the resource lookup chain.
                ' TryCast gives Nothing only when the resource found is not a DataTemplate.
                Return TryCast(element.FindResource("BomModeItemTemplate"), DataTemplate)

            ElseIf TypeOf templateItem Is SolbeLia.ObveVik.ModelModeItem Then

                Return TryCast(element.FindResource("ModelModeItemTemplate"), DataTemplate)

            ElseIf TypeOf templateItem Is SolbeLia.ObveVik.ConfigurationModeItem Then

                Return TryCast(element.FindResource("ConfigurationModeItemTemplate"), DataTemplate)

            End If

        End If

        Return Nothing

    End Function

End Class
