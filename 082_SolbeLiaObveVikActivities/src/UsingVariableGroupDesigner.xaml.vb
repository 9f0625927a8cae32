Imports System.Activities.Presentation

Partial Public Class UsingVariableGroupDesigner
    Inherits ActivityDesigner
End Class
