Imports System.Activities.Presentation

Partial Public Class FindMatchDesigner
    Inherits ActivityDesigner
End Class
