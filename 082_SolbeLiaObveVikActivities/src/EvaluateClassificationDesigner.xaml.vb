Imports System.Activities.Presentation

Partial Public Class EvaluateClassificationDesigner
    Inherits ActivityDesigner
End Class
