' A named drawing sheet that can be activated, reports whether it is empty and enumerates its
' views.
Imports System.Collections.Generic

Public Interface IDrawingSheet

    ReadOnly Property Name As String
    Sub Activate()
    ReadOnly Property IsEmpty As Boolean
    ReadOnly Property Views As IEnumerable(Of IDrawingView)

End Interface
