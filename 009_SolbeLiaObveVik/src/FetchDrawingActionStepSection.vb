Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Represents the description of an action that fetches related 
    ''' drawings of a given document from a connected application
    '''  during classification
    ''' </summary>
    Public Class FetchDrawingActionStepSection
        Inherits ConnectionDocumentActionStepSection

        ''' <summary>
        ''' The three constructors take a serialized parent, an existing element, or nothing.
        ''' </summary>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' A new element gets a fresh GUID as its Id.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:FetchDrawingActionStep Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' Gets the display name for this section instance
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Connection comes from the base class. When it is unset, the label reads "Fetch
                ' related drawings from (???)".
                Dim appName = "(???)"
                If Connection IsNot Nothing Then
                    appName = Connection.DisplayName
                End If
                Return String.Format("Fetch related drawings from {0}", appName)
            End Get
        End Property

    End Class

End Namespace
