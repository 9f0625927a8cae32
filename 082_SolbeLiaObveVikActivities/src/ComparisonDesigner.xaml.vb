Imports System.Activities.Presentation

Partial Public Class ComparisonDesigner
    Inherits ActivityDesigner
End Class
