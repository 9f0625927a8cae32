' Adapts an interop document to the API interface, exposing its owner, properties and
' configurations and performing ownership changes. Property and configuration reads build new
' wrapper lists from the live interop collections each time. The three ownership methods route
' their interop call through CheckApiResult, which turns a failed or non-zero result into an
' OwnershipException, so they return True only on success.
Imports System.Linq
Imports SolbeLia.ObveVik.Activities.Api
<CLSCompliant(False)>
Public Class PDMWDocument
    Inherits PDMWObject
    Implements IPDMWDocument

    Private _reference As PDMWorks.Interop.pdmworks.PDMWDocument

    Public Sub New(reference As PDMWorks.Interop.pdmworks.PDMWDocument)
        _reference = reference
    End Sub

    Friend Overloads ReadOnly Property PropertyReference As PDMWorks.Interop.pdmworks.PDMWProperties
        Get
            Return _reference.Properties
        End Get
    End Property

    Public ReadOnly Property Properties As IEnumerable(Of IPDMWProperty) Implements IPDMWDocument.Properties
        Get
            Dim returnProperties As New List(Of IPDMWProperty)()

            For index As Int32 = 0 To PropertyReference.Count - 1
                Dim reference As PDMWorks.Interop.pdmworks.PDMWProperty = PropertyReference(index)

                returnProperties.Add(New PDMWProperty(reference, PropertyReference))
            Next

            Return returnProperties
        End Get
    End Property

    ''' <summary>
    ''' Each configuration wrapper is built from the document's current collection; an empty
    ''' collection yields an empty list.
    ''' </summary>
    Public ReadOnly Property Configurations As IEnumerable(Of IPDMWConfiguration) Implements IPDMWDocument.Configurations
        Get
            Dim returnCfgs As New List(Of IPDMWConfiguration)()

            For index As Int32 = 0 To _reference.Configurations.Count - 1
                Dim reference As PDMWorks.Interop.pdmworks.PDMWConfiguration = _reference.Configurations(index)

                returnCfgs.Add(New PDMWConfiguration(reference))
            Next

            Return returnCfgs
        End Get
    End Property

    Public Sub AddProperty(name As String, value As String) Implements IPDMWDocument.AddProperty
        Dim newProperty As PDMWorks.Interop.pdmworks.PDMWProperty = PropertyReference.Add(name)
        newProperty.Value = value
        ' Commits the new property and its value to the collection.
        PropertyReference.Update()
    End Sub

    ''' <summary>
    ''' Returns True when ChangeOwner returns 0; any other code, say 5, becomes an
    ''' OwnershipException carrying 5.
    ''' </summary>
    Public Function ChangeOwnership(user As String) As Boolean Implements IPDMWDocument.ChangeOwnership
        CheckApiResult(
            Function()
                Return _reference.ChangeOwner(user)
            End Function,
            Sub(result)
                ' The message reads Name and Owner at throw time, that is, after the failed call.
                Throw New OwnershipException($"Could not change document {_reference.Name} ownership from user {_reference.Owner} to user {user}", result)
            End Sub
        )

        Return True
    End Function

    Public Function ReleaseOwnership() As Boolean Implements IPDMWDocument.ReleaseOwnership
        CheckApiResult(
            Function()
                Return _reference.ReleaseOwnership()
            End Function,
            Sub(result)
                Throw New OwnershipException($"Could not release document {_reference.Name} ownership. Current document owner is {_reference.Owner}.", result)
            End Sub
        )

        Return True
    End Function

    ''' <summary>
    ''' Runs the interop call and hands any failure to the caller's handler. If the call throws,
    ''' result is still -1 and the handler gets -1; otherwise any non-zero code is passed on. With
    ''' the handlers shown here, each of which throws, execution never reaches the second check
    ''' after a caught exception.
    ''' </summary>
    Private Sub CheckApiResult(apiCall As Func(Of Int32), throwException As Action(Of Int32))
        Dim result As Int32 = -1
        Try
            result = apiCall.Invoke()
        Catch ex As Exception
            throwException.Invoke(result)
        End Try

        If result <> 0 Then
            throwException.Invoke(result)
        End If
    End Sub

    Public Function TakeOwnership() As Boolean Implements IPDMWDocument.TakeOwnership
        CheckApiResult(
            Function()
                Return _reference.TakeOwnership()
            End Function,
            Sub(result)
                Throw New OwnershipException($"Could not take document {_reference.Name} ownership. Current document owner is {_reference.Owner}.", result)
            End Sub
        )

        Return True
    End Function

    Public ReadOnly Property Owner As String Implements IPDMWDocument.Owner
        Get
            Return _reference.Owner
        End Get
    End Property
End Class
