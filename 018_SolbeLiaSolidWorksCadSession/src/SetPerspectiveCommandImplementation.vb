' Turns perspective on or off in the first model view of the active document, according to the
' command's Boolean value.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Threading

Namespace SolbeLia.SolidWorks.CadSession

Public Class SetPerspectiveCommandImplementation
    Inherits ModelingCommandImplementation(Of SetPerspectiveCommand)

    Friend Sub New(info As SetPerspectiveCommand, context As DocumentContext)

        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)

        Dim isActiveYes As Boolean = True
        Dim isActive As Boolean = Command.PerspectiveValue
        Dim model As ModelDoc2 = GetActiveModel()

        Dim mv As ModelView = CType(model.GetFirstModelView(), ModelView)

        ' True adds perspective and False removes it. The view's current perspective state is not
        ' checked before either call.
        If isActive Then
            If isActiveYes = isActive Then
                mv.AddPerspective()
            End If
        Else
            mv.RemovePerspective()
        End If
    End Sub
End Class
End Namespace
