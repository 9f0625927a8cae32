Imports System.Activities.Presentation

Partial Public Class CreateXmlDocumentDesigner
    Inherits ActivityDesigner
End Class
