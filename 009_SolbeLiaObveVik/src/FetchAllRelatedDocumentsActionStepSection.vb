' Describes an action step that fetches all related documents from a connected application. The
' connection reference comes from ConnectionDocumentActionStepSection. A new instance writes a
' FetchAllRelatedDocumentsActionStep element with a fresh GUID Id, and its display name uses the
' connection's display name, or "(???)" when no connection is set.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class FetchAllRelatedDocumentsActionStepSection
        Inherits ConnectionDocumentActionStepSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:FetchAllRelatedDocumentsActionStep Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim appName = "(???)"
                If Connection IsNot Nothing Then
                    appName = Connection.DisplayName
                End If
                Return String.Format("Fetch all related documents from {0}", appName)
            End Get
        End Property

    End Class

End Namespace
