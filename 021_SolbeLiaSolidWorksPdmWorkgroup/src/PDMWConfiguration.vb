' Wraps one interop configuration so callers see its name and custom properties through the API
' interface. Properties yields a fresh list of property wrappers on each read, and AddProperty
' writes straight to the interop collection and then commits it.
Imports System.Linq

Imports PDMWorks.Interop.pdmworks

<CLSCompliant(False)>
Public Class PDMWConfiguration
    Implements ObveVik.Activities.Api.IPDMWConfiguration

    Private _reference As PDMWorks.Interop.pdmworks.PDMWConfiguration
    Public Sub New(reference As PDMWorks.Interop.pdmworks.PDMWConfiguration)
        _reference = reference
    End Sub

    Public ReadOnly Property Name As String Implements ObveVik.Activities.Api.IPDMWConfiguration.Name
        Get
            Return _reference.Name
        End Get
    End Property

    ''' <summary>
    ''' Reads the collection from the interop object on every access rather than caching it.
    ''' </summary>
    Friend Overloads ReadOnly Property PropertyReference As PDMWProperties
        Get
            Return _reference.Properties
        End Get
    End Property

    Public ReadOnly Property Properties As IEnumerable(Of ObveVik.Activities.Api.IPDMWProperty) Implements ObveVik.Activities.Api.IPDMWConfiguration.Properties
        Get
            Dim returnProperties As New List(Of ObveVik.Activities.Api.IPDMWProperty)()

            For index As Int32 = 0 To PropertyReference.Count - 1
                Dim reference As PDMWorks.Interop.pdmworks.PDMWProperty = PropertyReference(index)

                ' Each wrapper keeps the owning collection so that a later Value change can commit
                ' through Update.
                returnProperties.Add(New PDMWProperty(reference, PropertyReference))
            Next

            Return returnProperties
        End Get
    End Property

    Public Sub AddProperty(name As String, value As String)
        Dim newProperty As PDMWorks.Interop.pdmworks.PDMWProperty = PropertyReference.Add(name)
        newProperty.Value = value
        ' Without Update the new property and its value are not committed to the collection.
        PropertyReference.Update()
    End Sub
End Class
