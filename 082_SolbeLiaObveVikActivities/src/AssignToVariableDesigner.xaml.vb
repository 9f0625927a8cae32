' Declares a workflow activity designer that adds no members, so all its behavior comes from the
' ActivityDesigner base class.
Imports System.Activities.Presentation

Public Class AssignToVariableDesigner
    Inherits ActivityDesigner
End Class
