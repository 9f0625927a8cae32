' Chooses the data template for a batch-mode message row by looking up one of two named resources
' from the container's place in the resource tree.
Imports SolbeLia.ObveVik
Imports System.Windows
Imports System.Windows.Controls

Public Class BatchModeErrosViewErrorMessageDataTemplateSelector
    Inherits DataTemplateSelector

    ''' <summary>
    ''' Returns Nothing, meaning no template, unless the container is a FrameworkElement and the
    ''' item is a BatchModeItemMessagePresenter.
    ''' </summary>
    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

        Dim element = TryCast(container, FrameworkElement)
        If element IsNot Nothing AndAlso item IsNot Nothing AndAlso TypeOf item Is BatchModeItemMessagePresenter Then

            ' A summary message reaches this point only if it is also a
            ' BatchModeItemMessagePresenter; any other presenter falls back to the general
            ' template.
            Dim errorMessage As ItemErrorsSummaryMessage = TryCast(item, ItemErrorsSummaryMessage)

            If errorMessage IsNot Nothing Then
                ' FindResource searches the element's resources, then its ancestors and the
                ' application; if the key holds something other than a DataTemplate, the result is
                ' Nothing.
                Return TryCast(element.FindResource("ItemErrorsSummaryMessageDataTemplate"), DataTemplate)
            End If

            Return TryCast(element.FindResource("GeneralMessageDataTemplate"), DataTemplate)

        End If

        Return Nothing
    End Function

End Class
