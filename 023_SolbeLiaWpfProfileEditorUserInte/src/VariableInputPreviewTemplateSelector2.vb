' Chooses a variable input preview template by looking up a resource keyed by the class name of
' the section variable's type object.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ProfileEditor

Public Class VariableInputPreviewTemplateSelector2
    Inherits DataTemplateSelector


    Private _updating As Boolean


    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        ' This empty template is what comes back when the item, container or variable is missing.
        Dim result As New DataTemplate

        Dim cont = TryCast(container, FrameworkElement)

        Dim sectionPresenter As VariableInputSectionPresenter = TryCast(item, VariableInputSectionPresenter)

        'if both parts are not in place then let us fail gracefully
        If sectionPresenter Is Nothing Or cont Is Nothing Then
            Return result
        End If

        Dim model = sectionPresenter.Section.Variable
        If model Is Nothing Then
            Return result
        End If

        Dim variableType = model.Type

        ' A type object whose class is named Foo yields the key "Foo".
        Dim typeName As String = variableType.GetType().Name

        ' Yields Nothing when no resource has that key or it is not a DataTemplate.
        result = TryCast(cont.TryFindResource(typeName), DataTemplate)

        Return result
    End Function

End Class
