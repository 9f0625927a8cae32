' Info-level feed reporting that the given document was rebuilt.
Imports System.Diagnostics

Public Class DocumentRebuildFeed
    Inherits DocumentFeed

    Public Sub New(document As Document)
        MyBase.New(document, "Document was rebuilt.", document, TraceLevel.Info)
    End Sub
End Class
