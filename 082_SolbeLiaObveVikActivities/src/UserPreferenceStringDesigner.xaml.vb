Imports System.Activities.Presentation

Partial Public Class UserPreferenceStringDesigner
    Inherits ActivityDesigner
End Class
