Imports System.Activities.Presentation

Partial Public Class GlobalUserPreferenceDoubleDesigner
    Inherits ActivityDesigner
End Class
