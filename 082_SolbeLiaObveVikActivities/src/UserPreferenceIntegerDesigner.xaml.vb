Imports System.Activities.Presentation

Partial Public Class UserPreferenceIntegerDesigner
    Inherits ActivityDesigner
End Class
