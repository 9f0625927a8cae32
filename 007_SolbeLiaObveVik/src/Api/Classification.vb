' Captures, at construction, the id, name and description of an activity profile section as a
' read-only classification record, the kind kept in a BomRow's Classifications.
Namespace SolbeLia.ObveVik.Api

    Public Class Classification
        Private _id As String
        Private _name As String
        Private _description As String

        Public Sub New(ByVal section As ActivitySection)
            _name = section.Name
            _description = section.Description
            ' The section must also be an XmlElementSectionBase, because the id is read through
            ' that type; otherwise the cast throws InvalidCastException.
            _id = CType(section, XmlElementSectionBase).Id
        End Sub

        Public ReadOnly Property Id As String
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return _description
            End Get
        End Property
    End Class
End Namespace
