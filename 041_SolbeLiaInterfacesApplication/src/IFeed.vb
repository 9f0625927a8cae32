' Read-only message record with a trace level, a source object and an XML form.
Imports System.Diagnostics
Imports System.Xml.Linq

Public Interface IFeed

    ReadOnly Property Message As String

    ReadOnly Property Level As TraceLevel

    ReadOnly Property Source As Object

    Function ToXml() As XElement

End Interface
