' Wraps one res:Language element, either one already in a document or a new one built from a
' culture name, and exposes its Name attribute, a culture derived from that name and a section
' tree. The culture and the sections are built on first access and then cached. Sections come from
' the first res:Sections element under the owning resource's document root, not from the language
' element, so every Language of one resource sees the same sections.
Imports System.Globalization
Imports System.Xml.Linq
Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.Library.Xml
Imports <xmlns:res="http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd">

Public Class Language
    Private ReadOnly _stringResource As StringResource
    Private ReadOnly _languageElement As XElement = Nothing

    Private _cultureInfo As CultureInfo
    Private _sections As SectionCollection

    Public Sub New(ByVal languageElement As XElement, ByVal stringResource As StringResource)
        _languageElement = languageElement
        _stringResource = stringResource
    End Sub

    Public Sub New(ByVal languageName As String, ByVal stringResource As StringResource)
        ' The CultureInfo constructor throws for an unknown name, and its normalized Name is what
        ' gets stored, so "EN-us" is written as "en-US".
        _cultureInfo = New CultureInfo(languageName)
        _languageElement = <res:Language Name=<%= _cultureInfo.Name %>></res:Language>
        _stringResource = stringResource
    End Sub

    ''' <summary>
    ''' Temporary.
    ''' </summary>
    Friend ReadOnly Property Element As XElement
        Get
            Return _languageElement
        End Get
    End Property


    Public ReadOnly Property Name As String
        Get
            Return _languageElement.AttributeValue("Name")
        End Get
    End Property

    Public ReadOnly Property CultureInfo As CultureInfo
        Get
            If _cultureInfo Is Nothing Then
                _cultureInfo = New CultureInfo(Name)
            End If
            Return _cultureInfo
        End Get
    End Property

    Public ReadOnly Property Sections As SectionCollection
        Get
            If _sections Is Nothing Then
                _sections = New SectionCollection(_stringResource.XmlDocument.Root.<res:Sections>.First(), _stringResource)
            End If
            Return _sections
        End Get
    End Property


End Class
