' Reads the component references of one configuration and returns them as a list, while publishing
' progress feeds. A start feed is sent first, then a DocumentReferenceFeed for each component,
' then a finish feed. The document connection is opened only if it was closed, and it is closed
' again in Finally.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad

Public Class DocumentReferenceReader
    Inherits Cad.DocumentReferenceReader

#Region "Construction"

    Friend Sub New(configuration As Configuration)
        MyBase.New(configuration)
    End Sub

#End Region

#Region "DocumentReferencesReader Overrides"

    Public Overrides Function Read(cancellationToken As System.Threading.CancellationToken) As IEnumerable(Of IDocumentReference)
        NotifyOnNext(New StartReadingReferencesFeed(Me.Configuration))
        Dim returnList As IEnumerable(Of IDocumentReference)
        Dim resultList As New List(Of IDocumentReference)
        ' An empty or null configuration name returns an empty list at once, still sending both
        ' the start and the finish feed.
        If String.IsNullOrEmpty(Me.Configuration.Name) Then
            NotifyOnNext(New FinishReadingReferencesFeed(Me.Configuration))
            returnList = resultList
            Return returnList
        End If
        Dim needsClosure As Boolean = False
        Try
            If Not Me.Configuration.Document.ConnectionIsOpen Then
                needsClosure = True
                Me.Configuration.Document.OpenConnection(True)
            End If

            ' The native document is cast to ISwDMDocument14 to reach the configuration manager,
            ' and the configuration is looked up by name.
            Dim nativeConfiguration As Global.SolidWorks.Interop.swdocumentmgr.ISwDMConfiguration12 = CType(CType(Me.Configuration.Document, Document).NativeDocument, Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument14).ConfigurationManager.GetConfigurationByName(Me.Configuration.Name)
            ' A missing configuration throws ArgumentException. Finally still closes the
            ' connection, but no finish feed is sent.
            If nativeConfiguration Is Nothing Then
                Throw New ArgumentException(String.Format("Configuration {0} was not found in document {1}", Me.Configuration.Name, Me.Configuration.Document.FileName))
            End If
            Dim components As Array = nativeConfiguration.GetComponents()
            ' A null component array leaves the list empty.
            If components IsNot Nothing Then
                Dim arr As New ArrayList(components)
                ' Each element is cast to ISwDMComponent10, and each reference is added to the
                ' list before its feed is submitted.
                For Each nativeComponent As Global.SolidWorks.Interop.swdocumentmgr.ISwDMComponent10 In arr
                    Dim ref As New DocumentReference(nativeComponent)
                    resultList.Add(ref)
                    SubmitFeed(New DocumentReferenceFeed(Me.Configuration.Document, Me.Configuration, ref))
                Next
            End If
        Finally
            If needsClosure Then
                Me.Configuration.Document.CloseConnection()
            End If
        End Try

        NotifyOnNext(New FinishReadingReferencesFeed(Me.Configuration))
        returnList = resultList
        Return returnList
    End Function

#End Region

End Class
