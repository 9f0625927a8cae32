Imports System.Activities.Presentation

Partial Public Class GlobalUserPreferenceIntegerDesigner
    Inherits ActivityDesigner
End Class
