Imports System.Xml.Linq
Imports <xmlns:set="http://www.solbelia.com/Schemas/Settings.1.1.0.xsd">

''' <summary>
''' The set:Section elements under the set:Sections child of a resource or section element.
''' </summary>
Public Class SectionCollection

    Private ReadOnly _parentElement As XElement
    Private ReadOnly _root As SettingResource

    Friend Sub New(ByVal parentElement As XElement, ByVal root As SettingResource)
        _parentElement = parentElement
        _root = root
    End Sub

    ''' <summary>
    ''' Names match ignoring case, as registry key and value names do. A missing section is
    ''' created and attached, so looking one up changes the document.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal name As String) As Section
        Get
            Dim sectionsElement As XElement = _parentElement.<set:Sections>.FirstOrDefault()
            If sectionsElement Is Nothing Then
                sectionsElement = <set:Sections/>
                _parentElement.Add(sectionsElement)
            End If

            Dim sectionElement As XElement = (From s In sectionsElement.<set:Section> Where String.Equals(s.@Name, name, StringComparison.OrdinalIgnoreCase)).FirstOrDefault()
            If sectionElement Is Nothing Then
                sectionElement = <set:Section Name=<%= name %>/>
                sectionsElement.Add(sectionElement)
            End If

            Return New Section(sectionElement, _root)
        End Get
    End Property

End Class
