Imports System.Activities.Presentation

Partial Public Class IgnoreDocumentEventsDesigner
  Inherits ActivityDesigner

End Class
