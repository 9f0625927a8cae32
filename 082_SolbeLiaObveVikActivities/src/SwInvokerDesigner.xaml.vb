Imports System.Activities.Presentation

Partial Public Class SwInvokerDesigner
    Inherits ActivityDesigner
End Class
