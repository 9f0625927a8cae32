' Chooses a DataTemplate by matching the item's runtime class name against the Type of each
' TypeTemplate in Templates. Null items get the resource keyed by NullTemplate instead.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Collections
Imports System.Windows.Markup

Public Class TypeTemplateSelector : Inherits DataTemplateSelector

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate


        Dim element As FrameworkElement = TryCast(container, FrameworkElement)

        If item Is Nothing Then

            Return TryCast(element.FindResource(NullTemplate), DataTemplate)
        Else
            For Each obj In Templates

                Dim typeTemplate = TryCast(obj, TypeTemplate)

                ' Compares the short name without namespace, so a LicenseFilePresenter item
                ' matches Type "LicenseFilePresenter"; the first match wins and other entry types
                ' are skipped.
                If typeTemplate IsNot Nothing AndAlso item.[GetType]().Name = typeTemplate.Type Then
                    Return typeTemplate.Template
                End If
            Next
        End If

        ' With no match, Nothing leaves WPF to its default template choice.
        Return Nothing

    End Function

    Public Property Templates() As ArrayList
    Public Property NullTemplate() As String
End Class
