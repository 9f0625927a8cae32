' Represents the built-in default variable group, a VariableGroupSection whose XML element uses
' the fixed Id "DefaultVariableGroup" instead of a generated GUID. It reports itself as built-in
' and returns one constant name from both ToString and DisplayName.
Imports System.Xml.Linq
Imports SolbeLia.Library.Xml
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class DefaultVariableGroupSection
        Inherits VariableGroupSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' Because the Id is fixed, every element built here carries the same Id.
            Dim e = <var:VariableDefinitionGroup Id="DefaultVariableGroup"/>
            Return e
        End Function

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "Default Variable Group"
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Default Variable Group"
            End Get
        End Property
    End Class

End Namespace
