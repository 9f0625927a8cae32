' Handler delegate for the sheet activities; its argument names Sheet and Index match the
' dictionary keys the activities pass when scheduling it.
Option Explicit On
Option Strict On

Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities

Namespace SolbeLia.ObveVik.Activities
    Public Class DrawingSheetDelegate
        Inherits ActivityDelegate

        Public Property Sheet As DelegateInArgument(Of IDrawingSheet)

        Public Property Index As DelegateInArgument(Of Integer)

    End Class
End Namespace
