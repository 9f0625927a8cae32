' Holds the column list of a copy profile as a built-in section whose new XML is an empty
' cw:Columns element. Legacy parsing detaches the element from any parent, reads each
' cw:VariableColumn child as a VariableColumnSection, and then runs the base parsing.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class CopyProfileColumnsSection

        Inherits BuiltinProfileSection

#Region "Constructors"

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

#End Region

#Region "Profile Section"

        ''' <summary>
        ''' Creates the xml element for the section.
        ''' </summary>
        ''' <returns>XElement</returns>
        Protected Overrides Function CreateElement() As Xml.Linq.XElement
            Return <cw:Columns/>
        End Function

        ''' <summary>
        ''' Parses data from a pre 2020 document version
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            ' XElement.Remove throws when the element has no parent, so it is only called on an
            ' attached element.
            If Element.Parent IsNot Nothing Then
                Element.Remove()
            End If

            ParseLegacyData(Of VariableColumnSection)(Element.<cw:VariableColumn>, "Columns", Nothing)
            MyBase.ParseLegacyData()
        End Sub

#End Region

    End Class

End Namespace
