' Represents one res:Section element of a string resource, wrapping either an element already in
' the document or a new unattached one built from a name. Child sections and strings are exposed
' as two collections, each created on first access over this same element, so each reads and
' writes its own kind of child inside it. Sections built from a name are flagged as dynamically
' created, which lets path lookups tell sections that came from the loaded file apart from those a
' lookup added.
Imports System.Xml.Linq
Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.Library.Xml
Imports <xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd">

Public Class Section
    Private ReadOnly _stringResource As StringResource
    Private ReadOnly _sectionElement As XElement

    Private _sections As SectionCollection
    Private _strings As StringCollection
    Private _isDynamicallyCreated As Boolean

    Public Sub New(ByVal sectionElement As XElement, ByVal stringResource As StringResource)
        _sectionElement = sectionElement
        _stringResource = stringResource
    End Sub

    Public Sub New(ByVal name As String, ByVal stringResource As StringResource)
        _sectionElement = <res:Section Name=<%= name %>></res:Section>
        _stringResource = stringResource
        ' Only this constructor sets the flag, and StringResource.PathExists and PathHasChildren
        ' treat a flagged nested section as missing.
        _isDynamicallyCreated = True
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _sectionElement.AttributeValue("Name")
        End Get
    End Property

    ''' <summary>
    ''' Temporary.
    ''' </summary>
    Public ReadOnly Property Element As XElement
        Get
            Return _sectionElement
        End Get
    End Property


    Public ReadOnly Property Sections As SectionCollection
        Get
            If _sections Is Nothing Then
                _sections = New SectionCollection(_sectionElement, _stringResource)
            End If
            Return _sections
        End Get
    End Property


    ''' <summary>
    ''' Shares _sectionElement with Sections; clearing it removes only the string elements, so
    ''' child sections stay in the XML.
    ''' </summary>
    Public ReadOnly Property Strings As StringCollection
        Get
            If _strings Is Nothing Then
                _strings = New StringCollection(_sectionElement, _stringResource)
            End If
            Return _strings
        End Get
    End Property

    Public ReadOnly Property IsDynamicallyCreated As Boolean
        Get
            Return _isDynamicallyCreated
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
