' Declares an empty ActivityDesigner subclass, so the designer surface behaves exactly like the
' base class.
Imports System.Activities.Presentation
Public Class ForEachComponentDesigner
    Inherits ActivityDesigner
End Class
