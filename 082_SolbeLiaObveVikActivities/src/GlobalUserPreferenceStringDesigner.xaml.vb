Imports System.Activities.Presentation

Partial Public Class GlobalUserPreferenceStringDesigner
    Inherits ActivityDesigner
End Class
