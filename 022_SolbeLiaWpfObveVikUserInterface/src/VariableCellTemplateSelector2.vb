' Picks a grid cell template from the base class's Templates dictionary, keyed by a type name
' taken from the cell's variable definition, with "Default" as the fallback.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik.Variables

Public Class VariableCellTemplateSelector2
    Inherits TemplateSelector

    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.DataTemplate
        If item Is Nothing Then
            Return MyBase.Templates("Default")
        End If

        ' The key is the runtime type name of Definition.Type; a non-ItemGridCellContent item
        ' makes the cast throw.
        Dim key As String = CType(item, ItemGridCellContent).Variable.Definition.Type.GetType.Name

        If MyBase.Templates.ContainsKey(key) Then
            Return MyBase.Templates(key)
        End If

        ' Templates must hold a "Default" entry, or this lookup fails.
        Return MyBase.Templates("Default")
    End Function
End Class
