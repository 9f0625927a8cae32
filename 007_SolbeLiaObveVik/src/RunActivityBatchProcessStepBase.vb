' Abstract base for steps that run an activity, holding the activity's name and reference as XML
' attributes.
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik
    Public MustInherit Class RunActivityBatchProcessStepBase
        Inherits BatchProcessStep

        <XmlAttribute>
        Public Property ActivityName As String

        <XmlAttribute>
        Public Property ActivityRef As String
    End Class
End Namespace
