Imports System.Activities.Presentation

Partial Public Class AddDesigner
    Inherits ActivityDesigner
End Class
