Imports System.Activities.Presentation

Partial Public Class EvaluateValidationDesigner
    Inherits ActivityDesigner
End Class
