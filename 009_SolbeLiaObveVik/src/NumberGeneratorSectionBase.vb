' Abstract profile section for a number generator. Subclasses build the generator through
' CreateGenerator. The base exposes an editable Name, stored in the section's "Name" property and
' also used as DisplayName, plus the first child number-format section.
Imports System.Xml.Linq
Imports SolbeLia.NumberGenerator

Namespace SolbeLia.ObveVik
Public MustInherit Class NumberGeneratorSectionBase
    Inherits UserDefinedProfileSection

    Public MustOverride Function CreateGenerator() As NumberGeneratorBase

    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New()
    End Sub
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public ReadOnly Property NumberFormat As NumberFormatSection
        Get
            ' Yields Nothing when there is no NumberFormatSection child, and any extra ones are
            ' ignored.
            Return FindChildren(Of NumberFormatSection)().FirstOrDefault
        End Get
    End Property

    <IsEditableProperty,
        PropertyCategory("GeneralProperties")>
    Public Property Name As String
        Get
            Return [Property]("Name").Value
        End Get
        Set(value As String)
            [Property]("Name").Value = value
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Name
        End Get
    End Property
End Class
End Namespace
