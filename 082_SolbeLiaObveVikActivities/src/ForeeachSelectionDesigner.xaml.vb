' Declares an empty ActivityDesigner subclass, relying entirely on the inherited designer
' behavior.
Imports System.Activities.Presentation
Public Class ForEachSelectionDesigner
    Inherits ActivityDesigner
End Class
