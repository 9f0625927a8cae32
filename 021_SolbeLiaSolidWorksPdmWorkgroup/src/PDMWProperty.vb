''' <summary>
''' Wraps one interop property together with its owning collection so that reads go to the property
''' and writes persist at once. Setting Value assigns it and then calls Update on the collection,
''' committing each change separately.
''' </summary>
<CLSCompliant(False)>
Public Class PDMWProperty
    Implements ObveVik.Activities.Api.IPDMWProperty

    Private _propertiesRef As PDMWorks.Interop.pdmworks.PDMWProperties
    Private _reference As PDMWorks.Interop.pdmworks.PDMWProperty

    Public Sub New(reference As PDMWorks.Interop.pdmworks.PDMWProperty, propertiesRef As PDMWorks.Interop.pdmworks.PDMWProperties)
        _reference = reference
        _propertiesRef = propertiesRef
    End Sub

    Public ReadOnly Property Name As String Implements ObveVik.Activities.Api.IPDMWProperty.Name
        Get
            Return _reference.Name
        End Get
    End Property

    Public Property Value As String Implements ObveVik.Activities.Api.IPDMWProperty.Value
        Get
            ' Value is read live from the interop object, not cached.
            Return _reference.Value
        End Get
        Set(value As String)
            _reference.Value = value
            _propertiesRef.Update()
        End Set
    End Property
End Class
