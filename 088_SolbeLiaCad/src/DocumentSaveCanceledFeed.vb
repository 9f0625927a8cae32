' Info-level feed reporting that saving the given document was canceled.
Imports System.Diagnostics

Public Class DocumentSaveCanceledFeed
    Inherits DocumentFeed


    Public Sub New(document As Document)
        MyBase.New(document, "Document save was canceled.", document, TraceLevel.Info)
    End Sub
End Class
