' Lists the components directly under a configuration's root component as document references,
' ordered as their features appear in the document's feature tree. Read announces the start, runs
' ReadReferences on the document context's dispatcher thread, pumps that thread's queue once and
' then announces the end. ReadReferences builds one ComponentDocumentReference per child and
' submits a feed for each as it goes. It then returns the references sorted by readComponentOrder.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Windows.Threading
Imports SWLib = SolidWorks.Interop.sldworks
Imports casLib = SolbeLia.Interfaces.Cad
Imports CadLib = SolbeLia.Cad
Imports System.Threading

Namespace SolbeLia.SolidWorks.CadSession
Public Class ReferenceReader
    Inherits CadLib.DocumentReferenceReader


    Friend Sub New(configuration As Configuration)
        MyBase.New(configuration)
    End Sub

    Public Overrides Function Read(cancellationToken As CancellationToken) As IEnumerable(Of Interfaces.Cad.IDocumentReference)
        SubmitFeed(New CadLib.StartReadingReferencesFeed(Me.Configuration))

        Dim useDispatcher As Boolean = True
        Dim references As IEnumerable(Of Interfaces.Cad.IDocumentReference)
        ' Native calls run through the context's dispatcher, so they execute on the dispatcher's
        ' thread; Invoke blocks until ReadReferences returns.
        Dim contextDispatcher As Dispatcher = CType(Configuration.Document.Context, DocumentContext).Dispatcher
        If useDispatcher Then
            references = CType(contextDispatcher.Invoke(Of IEnumerable(Of Interfaces.Cad.IDocumentReference))(
                Function()
                    Return ReadReferences(cancellationToken)
                End Function), List(Of Interfaces.Cad.IDocumentReference))
            ' Lets work queued on the current dispatcher during the read run before the finish
            ' feed is sent.
            DoEvents()
        Else
            references = ReadReferences(cancellationToken)
        End If
        SubmitFeed(New CadLib.FinishReadingReferencesFeed(Me.Configuration))

        Return references
    End Function

    <SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
    Private Sub DoEvents()
        Try
            ' A nested frame is pushed, and a background-priority callback ends it, so PushFrame
            ' returns once queued work of higher priority has run. An AccessViolationException
            ' while pumping is swallowed and reading continues.
            Dim frame As New DispatcherFrame()
            System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke(
                DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrame), frame)
            Dispatcher.PushFrame(frame)

        Catch ex As AccessViolationException
            Return
        End Try
    End Sub

    Private Function ExitFrame(f As Object) As Object
        CType(f, DispatcherFrame).Continue = False
        Return Nothing
    End Function

    Private Function ReadReferences(cancellationToken As CancellationToken) As IEnumerable(Of Interfaces.Cad.IDocumentReference)
        Dim references As New List(Of Interfaces.Cad.IDocumentReference)

        Dim swConfiguration As SWLib.Configuration = CType(CType(CType(Configuration.Document, Document).NativeDocument, SWLib.IModelDoc2).GetConfigurationByName(Configuration.Name), SWLib.Configuration)
        If swConfiguration Is Nothing Then
            Throw New InvalidOperationException(String.Format("Configuration {0} was not found in document {1}", Configuration.Name, Configuration.Document.FileName))
        End If

        Dim rootComponent As SWLib.Component2 = swConfiguration.GetRootComponent3(True)

        Dim refDictionary As New Dictionary(Of String, CadLib.DocumentReference)


        Dim children As Array = CType(rootComponent.GetChildren(), Array)
        ' A configuration with no children, or a cancellation requested before the loop, returns
        ' an empty list. Cancellation is not checked again inside the loop.
        If children Is Nothing Then Return references
        If cancellationToken.IsCancellationRequested Then Return references

        Dim childrenArray As New ArrayList(children)

        For Each child As SWLib.Component2 In childrenArray
            Dim documentReference As New ComponentDocumentReference(child, Nothing)
            ' Keys are component names. A feed is sent for every child even if the sort below
            ' leaves it out.
            refDictionary.Add(documentReference.Name, documentReference)
            SubmitFeed(New CadLib.DocumentReferenceFeed(Me.Configuration.Document, Me.Configuration, documentReference))
        Next

        'now sort them.
        For Each n As String In readComponentOrder()
            If refDictionary.ContainsKey(n) Then references.Add(refDictionary(n))
        Next


        Return references
    End Function

    'feature order = insert order.
    Private Function readComponentOrder() As List(Of String)
        Dim list As New List(Of String)

        ' Walks the features from FirstFeature through GetNextFeature until Nothing, keeping the
        ' names of features whose type name is Reference or ReferencePattern.
        Dim feature As SWLib.Feature = CType(CType(CType(Configuration.Document, Document).NativeDocument, SWLib.IModelDoc2).FirstFeature, SWLib.Feature)
        While feature IsNot Nothing
            Dim typename As String = feature.GetTypeName2()
            If typename = "Reference" OrElse
                typename = "ReferencePattern" Then
                list.Add(feature.Name)
            End If
            feature = CType(feature.GetNextFeature, SWLib.Feature)
        End While
        Return list
    End Function

End Class


End Namespace
