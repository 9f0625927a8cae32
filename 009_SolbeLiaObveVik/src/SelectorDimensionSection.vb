' Represents a selector part that points to a profile variable by id. It stores the reference as
' the VariableRef attribute and resolves it on demand against the profile's variable sections.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    Public Class SelectorDimensionSection
        Inherits SelectorPartSection

        Public Sub New(parent As ProfileSection)
            MyBase.New(parent)
        End Sub

        Public Sub New(parent As ProfileSection, e As XElement)
            MyBase.New(parent, e)
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:SelectorDimension Id="TempId" xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
        End Function

        Public Property VariableRef As String
            Get
                ' Returns Nothing when the attribute is absent.
                Return Me.Element.@VariableRef
            End Get
            Set(value As String)
                Me.Element.@VariableRef = value
            End Set
        End Property

        Public ReadOnly Property Variable As VariableSection
            Get
                ' Looked up again on every read, so it follows later changes to VariableRef. What
                ' comes back for an unknown id depends on FindChild.
                Return Root.Variables.FindChild(Of VariableSection)(Me.VariableRef)
            End Get
        End Property
    End Class
End Namespace
