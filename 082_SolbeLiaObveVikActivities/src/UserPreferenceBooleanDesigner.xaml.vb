Imports System.Activities.Presentation

Partial Public Class UserPreferenceBooleanDesigner
    Inherits ActivityDesigner
End Class
