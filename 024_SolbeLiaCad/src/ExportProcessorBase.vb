''' <summary>
''' Shared base for export processors, passing both construction routes straight to
''' ComponentProcessor.
''' </summary>
Public Class ExportProcessorBase
    Inherits ComponentProcessor

    Public Sub New(ByVal t As Type)
        MyBase.New(t)
    End Sub

    Public Sub New(ByVal source As XElement)
        MyBase.New(source)
    End Sub
End Class
