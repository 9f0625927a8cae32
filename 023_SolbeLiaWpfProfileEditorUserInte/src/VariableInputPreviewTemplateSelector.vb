' Chooses the preview template for a variable input section by looking up a resource named after
' the class of the variable's Type value.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor

Public Class VariableInputPreviewTemplateSelector : Inherits DataTemplateSelector

    #Region "Private Fields"

    Private _updating As Boolean

    #End Region
    
    #Region "Public Methods"

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As System.Windows.DataTemplate

        Dim template = New DataTemplate()
        Dim element = TryCast(container, FrameworkElement)
        Dim presenter = TryCast(item, VariableInputSectionPresenter)

        ' Or evaluates both sides, so a wrong item type or a non-FrameworkElement container still
        ' yields the empty template.
        If presenter Is Nothing Or element Is Nothing Then

            Return template
        End If

        Dim varSection = presenter.Section.Variable

        If varSection Is Nothing Then

            Return template
        End If

        Dim typeString = varSection.Type.GetType.Name
        ' The lookup searches the element tree, then application resources; a missing key or
        ' non-DataTemplate resource returns Nothing.
        template = TryCast(element.TryFindResource(typeString), DataTemplate)

        Return template
    End Function

    #End Region

End Class
