Imports System.Activities.Presentation

Partial Public Class SetClassificationDesigner
    Inherits ActivityDesigner
End Class
