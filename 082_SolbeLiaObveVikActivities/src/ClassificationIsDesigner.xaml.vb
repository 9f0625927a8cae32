Imports System.Activities.Presentation

Partial Public Class ClassificationIsDesigner
    Inherits ActivityDesigner
End Class
