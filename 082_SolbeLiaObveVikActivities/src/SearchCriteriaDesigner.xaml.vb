Imports System.Activities.Presentation

Partial Public Class SearchCriteriaDesigner
    Inherits ActivityDesigner
End Class
