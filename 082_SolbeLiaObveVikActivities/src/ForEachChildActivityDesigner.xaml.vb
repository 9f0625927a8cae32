Imports System.Activities.Presentation

Partial Public Class ForEachChildActivityDesigner
    Inherits ActivityDesigner
End Class
