Imports System.Activities.Presentation

Partial Public Class ActivateModeDesigner
    Inherits ActivityDesigner
End Class
