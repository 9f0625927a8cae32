Imports System.Activities.Presentation

Partial Public Class UsingItemTableDesigner
    Inherits ActivityDesigner
End Class
