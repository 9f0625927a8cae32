Imports System.Activities.Presentation

Partial Public Class ConvertToUnitDesigner
    Inherits ActivityDesigner
End Class
