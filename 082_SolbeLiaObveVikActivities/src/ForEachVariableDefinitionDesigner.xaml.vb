Imports System.Activities.Presentation

Partial Public Class ForEachVariableDefinitionDesigner
    Inherits ActivityDesigner
End Class
