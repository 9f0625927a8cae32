' Declares an empty ActivityDesigner subclass, relying entirely on the inherited designer
' behavior.
Imports System.Activities.Presentation

Public Class GenerateFileNameDesigner
    Inherits ActivityDesigner
End Class
