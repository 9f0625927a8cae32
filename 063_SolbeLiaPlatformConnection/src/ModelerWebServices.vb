''' <summary>
''' Groups calls under the modeler resource path and creates one DocumentWebServices, given this
''' instance, which Documents returns each time.
''' </summary>
Public Class ModelerWebServices
    Inherits PlatformWebServices

    Private _documents As DocumentWebServices

    Public Sub New(ByVal api As PlatformApi)
        MyBase.New(api, "enovia/resources/v1/modeler")
        _documents = New DocumentWebServices(Me)
    End Sub

    Public ReadOnly Property Documents() As DocumentWebServices
        Get
            Return _documents
        End Get
    End Property


End Class
