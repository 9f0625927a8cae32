Imports System.Activities.Presentation

Partial Public Class CallSubroutineDesigner
    Inherits ActivityDesigner
End Class
