' Default value that produces a fresh GUID each time one is requested. It serializes as an empty
' var:GuidDefaultValue element in the variable-definition namespace, with the shared base elements
' appended.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class GuidDefaultValue
        Inherits DefaultValueType

        Public Sub New(ByVal section As DefaultValueBaseSection)
            MyBase.New(section)
        End Sub

        Public Sub New(e As XElement, s As DefaultValueBaseSection)
            MyBase.New(e, s)
        End Sub

        Public Overrides Function CreateElement() As XElement
            ' XML literal; the var prefix resolves to the namespace imported at the top of the
            ' file.
            Dim p = <var:GuidDefaultValue/>
            AddBaseElements(p)
            Return p
        End Function

        Public Overrides Function GetDefaultValue(p As IDefaultValueProvider) As String
            ' The provider argument is ignored. The default Guid format gives 36 characters: 32
            ' hex digits split by four hyphens.
            Return Guid.NewGuid.ToString
        End Function
        Public Overrides ReadOnly Property HasDefaultValue As Boolean
            Get
                ' Always true, because a GUID can always be generated.
                Return True
            End Get
        End Property
        Protected Overrides Function GetDisplayName() As String
            Return "New GUID"
        End Function
    End Class
End Namespace
