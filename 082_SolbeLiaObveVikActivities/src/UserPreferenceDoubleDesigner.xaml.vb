Imports System.Activities.Presentation

Partial Public Class UserPreferenceDoubleDesigner
    Inherits ActivityDesigner
End Class
