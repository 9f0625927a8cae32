Imports SolbeLia.Library.Xml

''' <summary>
''' A document family with two versions: Item has Text in 1.0.0 and Name in 1.1.0.
''' Schemas come from the Schemas folder of the output, the style sheet from this assembly.
''' </summary>
Public Class SampleDocument
    Inherits VersionedXmlDocument

    Public Const CurrentNamespace As String = "http://www.solbelia.com/Schemas/Sample.1.1.0.xsd"

    Protected Overrides Function CreateDefinition() As DocumentVersionDefinition
        Dim definition As New DocumentVersionDefinition("Sample", New DocumentVersion(1, 0, 0))
        Return New DocumentVersionDefinition(definition, New DocumentVersion(1, 1, 0))
    End Function
End Class
