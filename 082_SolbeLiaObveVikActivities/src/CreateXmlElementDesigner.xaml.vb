Imports System.Activities.Presentation

Partial Public Class CreateXmlElementDesigner
    Inherits ActivityDesigner
End Class
