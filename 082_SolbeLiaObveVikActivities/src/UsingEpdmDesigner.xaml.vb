Imports System.Activities.Presentation

Partial Public Class UsingEpdmDesigner
    Inherits ActivityDesigner
End Class
