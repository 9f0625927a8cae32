Imports SolbeLia.Library.Application

''' <summary>
''' An extension for ApplicationExtensionFactory to find: the tests register it in the registry.
''' </summary>
Public Class SampleExtension
    Inherits ApplicationExtension

    Public Sub New(application As ApplicationBase)
        MyBase.New(application)
    End Sub

    Public Overrides ReadOnly Property LicenseName As String
        Get
            Return "sample"
        End Get
    End Property

    Public Overrides ReadOnly Property ApplicationName As String
        Get
            Return "Sample"
        End Get
    End Property
End Class
