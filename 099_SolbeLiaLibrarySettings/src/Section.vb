Imports System.Xml.Linq

''' <summary>
''' Wraps one set:Section element; its child sections and its settings sit in the set:Sections
''' and set:Settings children of that element.
''' </summary>
Public Class Section

    Private ReadOnly _sectionElement As XElement
    Private ReadOnly _root As SettingResource

    Friend Sub New(ByVal sectionElement As XElement, ByVal root As SettingResource)
        _sectionElement = sectionElement
        _root = root
    End Sub

    Public ReadOnly Property Sections As SectionCollection
        Get
            Return New SectionCollection(_sectionElement, _root)
        End Get
    End Property

    Public ReadOnly Property Settings As SettingCollection
        Get
            Return New SettingCollection(_sectionElement, _root)
        End Get
    End Property

End Class
