Imports System.Activities.Presentation

Partial Public Class ForEachTableRowDesigner
    Inherits ActivityDesigner
End Class
