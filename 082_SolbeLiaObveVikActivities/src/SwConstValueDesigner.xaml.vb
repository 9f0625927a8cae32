Imports System.Activities.Presentation

Partial Public Class SwConstValueDesigner
    Inherits ActivityDesigner
End Class
