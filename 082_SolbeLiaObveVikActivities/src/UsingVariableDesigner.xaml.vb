Imports System.Activities.Presentation

Partial Public Class UsingVariableDesigner
    Inherits ActivityDesigner
End Class
