Imports System.Activities.Presentation

Partial Public Class GlobalUserPreferenceBooleanDesigner
    Inherits ActivityDesigner
End Class
