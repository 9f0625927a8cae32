''' <summary>
''' The link data of parameter links (pl:ParameterLinks). Older versions are converted with the
''' style sheets embedded in this assembly, named like ParameterLink.1.0.0.To.1.1.0.xslt.
''' </summary>
Public Class ParameterLinkDocument
    Inherits VersionedXmlDocument

    Public Sub New(ByVal schemaSource As ISchemaSource)
        MyBase.New(schemaSource, New ResourceStyleSheetSource(GetType(ParameterLinkDocument).Assembly))
    End Sub

    ''' <summary>
    ''' 2007.3.2, then 1.0.0, then the current 1.1.0.
    ''' </summary>
    Protected Overrides Function CreateDefinition() As DocumentVersionDefinition
        Dim definition As New DocumentVersionDefinition("ParameterLink", New DocumentVersion(2007, 3, 2))
        definition = New DocumentVersionDefinition(definition, New DocumentVersion(1, 0, 0))
        Return New DocumentVersionDefinition(definition, New DocumentVersion(1, 1, 0))
    End Function

End Class
