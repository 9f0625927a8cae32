' Hosts an ActiveX viewer in Windows Forms, identified by the class id given to the constructor.
' On first creation it passes the underlying ActiveX object out through OnViewerCreated.
' OpenDocument then drives that object by late binding, tracing failures instead of throwing.
Imports System.Windows.Forms

Public Class EDrawingsHost
    Inherits AxHost

    Private _isLoaded As Boolean = False

    Public Sub New(guid As String, viewerType As Type)
        MyBase.New(guid)
    End Sub

    <CLSCompliant(False)>
    Public Event OnViewerCreated As EventHandler(Of Object)

#Region "Overrides"

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()

        ' The flag ensures the event is raised at most once per host instance.
        If (_isLoaded = False) Then

            _isLoaded = True

            Dim ocx = Me.GetOcx()

            RaiseEvent OnViewerCreated(Me, ocx)

        End If
    End Sub

#End Region

#Region "Public methods"

    Public Sub OpenDocument(fileName As String)
        Dim ocx = Me.GetOcx()

        ' GetOcx yields Nothing until the ActiveX instance exists, so call this after
        ' OnViewerCreated.
        If (ocx Is Nothing) Then
            Trace.TraceError("Failed to open document: no viewer instance.")

            Exit Sub
        End If
        ' Calling the method by name lets one host drive whichever versioned control was loaded.
        Try
            ' https://help.solidworks.com/2025/english/api/sldworksapi/SolidWorks.Interop.EModelViewControl~SolidWorks.Interop.EModelViewControl.AxEModelView_EMVOpenDoc.html
            ocx.GetType().InvokeMember(
                "OpenDoc",
                Reflection.BindingFlags.InvokeMethod,
                Nothing,
                ocx,
                {fileName, False, False, False, ""})
        Catch ex As Exception
            Trace.TraceError("Failed to open document: {0}", ex.Message)
        End Try
    End Sub

#End Region

End Class
