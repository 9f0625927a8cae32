' Models a material variable stored as a Material element whose ListRef attribute points to a list
' section. The loading constructor also keeps the ListRef text in a field, while the ListRef
' property reads and writes the attribute through the base indexer. CreateElement builds a new
' element with an empty list reference and a preset display column name.
Namespace SolbeLia.ObveVik
Public Class MaterialVariableType
    Inherits VariableType


    Friend Sub New(e As XElement, s As VariableSection)
        MyBase.New(e, s)
        ' The VB XML attribute axis yields Nothing when the loaded element has no ListRef
        ' attribute.
        Me._listRef = e.@ListRef
    End Sub

    Sub New(ByVal s As VariableSection)
        MyBase.New(s)
    End Sub
    Friend Overrides Function CreateElement() As XElement
        Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
        Dim material = ns.GetName("Material")
        Dim xListRef = XNamespace.None.GetName("ListRef")
        Dim displayColumnName = XNamespace.None.GetName("DisplayColumnRef")
        Dim varNs As XNamespace = "http://www.w3.org/2000/xmlns/"
        Dim varNsName = varNs.GetName("var")

        Dim result As XElement = New XElement(material)
        result.Add(New XAttribute(xListRef, String.Empty))
        ' New materials display the column named MaterialNameColumn until the attribute is
        ' changed, and this class offers no property for it.
        result.Add(New XAttribute(displayColumnName, "MaterialNameColumn"))
        result.Add(New XAttribute(varNsName, ns.NamespaceName))

        AddDefaultValue(result)

        Return result
    End Function

    ''' <summary>
    ''' Gets or sets the reference to the List that is being displayed
    ''' </summary>
    <IsProfileSectionReference(GetType(ListSection))>
    Public Property ListRef() As String
        Get
            Return Me("ListRef", Element)
        End Get
        Set(ByVal Value As String)
            Me("ListRef", Element) = Value
        End Set
    End Property

End Class
End Namespace
