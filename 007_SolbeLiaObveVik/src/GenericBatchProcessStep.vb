' Concrete step that adds only a name and a description read from XML attributes; its log line
' prints Name.
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik
    Public Class GenericBatchProcessStep
        Inherits BatchProcessStep

        <XmlAttribute>
        Public Property Name As String

        <XmlAttribute>
        Public Property Description As String

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class
End Namespace
