' Orients the active model to a standard or saved named view, then optionally zooms. A name such
' as "*Front" is stripped of its star and tried as the standard view enum "swFrontView". If that
' fails, the raw name is shown as a custom view and applied as a camera name. A leading star
' always triggers zoom to fit.
Imports SolbeLia.Interfaces.Cad
Imports System.Threading

Namespace SolbeLia.SolidWorks.CadSession
Public Class ShowNamedViewCommandImplementation
    Inherits ModelingCommandImplementation(Of ShowNamedViewCommand)
    Friend Sub New(info As ShowNamedViewCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub
    Public Overrides Sub Execute(token As Threading.CancellationToken)
        Dim activeDoc As Global.SolidWorks.Interop.sldworks.ModelDoc2 = GetActiveModel()
        If activeDoc Is Nothing Then
            Throw New NoActiveDocumentException
        End If
        Dim vn As String = Command.ViewName
        If vn.StartsWith("*") Then
            vn = vn.Substring(1)
        End If

        Dim v = String.Format("sw{0}View", vn)
        activeDoc.Extension.HideFeatureManager(Command.HideFeatureManager)
        Dim s As Global.SolidWorks.Interop.swconst.swStandardViews_e
        ' Enum.TryParse without ignoreCase is case-sensitive, so "*front" misses the enum and goes
        ' to the custom-name branch.
        If [Enum].TryParse(v, s) Then
            activeDoc.ShowNamedView2(String.Empty, s)
        Else
            activeDoc.ShowNamedView2(Command.ViewName, -1)
            Dim activeView As Global.SolidWorks.Interop.sldworks.ModelView = activeDoc.ActiveView
            activeView.SetCameraByName(Command.ViewName)
        End If
        If Command.ViewName.StartsWith("*") Then
            activeDoc.ViewZoomtofit2()
        ElseIf Command.ZoomToFit Then
            activeDoc.ViewZoomtofit2()
        End If

        If Command.ZoomIn Then
            ' A count of zero does nothing, and a count of N calls ViewZoomin N times.
            If Command.ZoomInTimes < 0 Then
                Throw New ArgumentException("Please enter a positive integer value.")
            ElseIf Command.ZoomInTimes > 1 Then
                For i As Integer = 1 To Command.ZoomInTimes
                    activeDoc.ViewZoomin()
                Next
            ElseIf Command.ZoomInTimes = 1 Then
                activeDoc.ViewZoomin()
            End If
        End If
    End Sub

End Class

End Namespace
