' Picks a data template for profile tree items by the XML element's local name, mapping known
' names onto a few shared templates held in the inherited Resources dictionary. Names not listed
' fall back to ResourceTemplateSelector, which looks up the name plus "Template" and then
' DefaultTemplateKey.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Linq

''' <summary>
''' Advanced template selector, supports hierachical lists and picklist item templates
''' </summary>
Public Class ProfileTemplateSelector
    Inherits ResourceTemplateSelector
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Selects template for item
    ''' </summary>
    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.DataTemplate

        ' item is expected to be an XElement. Anything else leaves elt Nothing and goes to the
        ' base class lookup.
        Dim template As DataTemplate = Nothing
        Dim elt = TryCast(item, XElement)
        If elt Is Nothing Then Return MyBase.SelectTemplate(item, container)

        ' Every key used below must be registered in Resources before templates are selected,
        ' because the Select only maps element names to keys.
        Select Case elt.Name.LocalName
            Case "SettingResource",
                "Header"
                template = CType(Me.Resources("SingleItemTemplate"), DataTemplate)

            Case "FileSystemDataSource",
                "DatabaseDataSource",
                "Query",
                "DataSet",
                "ParameterLinkDefinition",
                "FileNameDefinition",
                "DirectoryNameDefinition",
                "ParameterDefinitionGroup",
                "DocumentManagerMode",
                "ComponentProcessorDefinition",
                "ParameterLinkDefinition"
                template = CType(Me.Resources("HierarchicalTemplateWithName"), DataTemplate)

            Case "ScriptActionDefinition"
                template = CType(Me.Resources("SingleItemTemplateWithName"), DataTemplate)

            Case "DataSets"
                template = CType(Me.Resources("HierarchicalTemplateWithHeader"), DataTemplate)

            Case "TextFile",
                "XmlFile",
                "Parameter",
                "DataTable",
                "DataView"
                template = CType(Me.Resources("SingleItemTemplateWithName"), DataTemplate)

            Case "LegacyNumberGenerator",
                "SqlNumberSeriesGenerator",
                "SqlNumberGenerator"
                template = CType(Me.Resources("SingleItemTemplateWithId"), DataTemplate)

            ' For example an element named ParameterDefinition goes to the base lookup for key
            ' "ParameterDefinitionTemplate"; if that key is absent and DefaultTemplateKey is unset
            ' or not in Resources, the base throws InvalidOperationException.
            Case Else
                template = MyBase.SelectTemplate(item, container)

        End Select

        Return template
    End Function
End Class
