Imports SolbeLia.Interfaces
Imports Xunit

Public Class DocumentDataAdapterTests

    <Fact>
    Public Sub RequestsGoToTheFirstAdapterForTheFileElseANeutralAnswer()
        Using aggregate As New DocumentDataAdapter
            Dim parts As New ExtensionAdapter(".sldprt", "Parts")
            Dim assemblies As New ExtensionAdapter(".sldasm", "Assemblies")
            aggregate.Adapters.Add(parts)
            aggregate.Adapters.Add(assemblies)
            aggregate.Adapters.Add(New ExtensionAdapter(".sldprt", "Later parts"))

            Assert.Equal("Parts", aggregate.GetContextName("bracket.sldprt"))
            Assert.Equal("None", aggregate.GetContextName("sheet.slddrw"))

            Assert.True(aggregate.OpenConnection(New DocumentInfo("frame.sldasm", DocumentType.Assembly, "Default")))
            Assert.Equal({"frame.sldasm"}, assemblies.Opened.ToArray())
            Assert.Empty(parts.Opened)

            Dim drawing As New DocumentInfo("sheet.slddrw", DocumentType.Drawing, Nothing)
            Assert.False(aggregate.OpenConnection(drawing))
            Assert.Empty(aggregate.GetReferencedDocuments(drawing))
            Assert.Empty(aggregate.GetFeatures(drawing))
        End Using
    End Sub

    <Fact>
    Public Sub AdapterNoticesComeFromTheAggregateUntilTheAdapterIsRemoved()
        Using aggregate As New DocumentDataAdapter
            Dim adapter As New ExtensionAdapter(".sldprt", "Parts")
            aggregate.Adapters.Add(adapter)
            Dim senders As New List(Of Object)
            AddHandler aggregate.DocumentDestroyed, Sub(sender, e) senders.Add(sender)
            Dim document As New DocumentInfo("bracket.sldprt", DocumentType.Part, Nothing)

            adapter.Destroy(document)
            aggregate.Adapters.Remove(adapter)
            adapter.Destroy(document)

            Assert.Equal({CObj(aggregate)}, senders.ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' Takes the documents with one file extension and records the connections it opens.
    ''' </summary>
    Private Class ExtensionAdapter
        Implements IDocumentDataAdapter, IDisposable

        Private ReadOnly _extension As String
        Private ReadOnly _contextName As String
        Public ReadOnly Opened As New List(Of String)

        Public Sub New(extension As String, contextName As String)
            _extension = extension
            _contextName = contextName
        End Sub

        Public Sub Destroy(document As IDocumentInfo)
            RaiseEvent DocumentDestroyed(Me, New DocumentDestroyedEventArgs(document))
        End Sub

        Public Event DocumentNameChanged As EventHandler(Of DocumentNameChangedEventArgs) Implements IDocumentDataAdapter.DocumentNameChanged
        Public Event InvalidateDocument As EventHandler(Of InvalidateDocumentEventArgs) Implements IDocumentDataAdapter.InvalidateDocument
        Public Event DocumentDestroyed As EventHandler(Of DocumentDestroyedEventArgs) Implements IDocumentDataAdapter.DocumentDestroyed
        Public Event EntityRenamed As EventHandler(Of EntityRenamedEventArgs) Implements IDocumentDataAdapter.EntityRenamed
        Public Property SelectionProvider As ISelectionProvider Implements IDocumentDataAdapter.SelectionProvider

        Public ReadOnly Property ContextName As String Implements IDocumentDataAdapter.ContextName
            Get
                Return _contextName
            End Get
        End Property

        Public Function CanProvideDataFor(documentFileName As String) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
            Return IO.Path.GetExtension(documentFileName) = _extension
        End Function
        Public Function CanProvideDataFor(document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
            Return document.FileExtension = _extension
        End Function
        Public Function CanProvideDataFor(feature As IFeatureInfo) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
            Return CanProvideDataFor(feature.ParentDocument)
        End Function
        Public Function CanProvideDataFor(parameter As IParameterInfo) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
            Return CanProvideDataFor(parameter.ParentFeature)
        End Function
        Public Function OpenConnection(document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.OpenConnection
            Opened.Add(document.FileName)
            Return True
        End Function
        Public Function GetContextName(documentFileName As String) As String Implements IDocumentDataAdapter.GetContextName
            Return _contextName
        End Function

        Public Function GetDocumentInfo(documentName As String) As IDocumentInfo Implements IDocumentDataAdapter.GetDocumentInfo
            Throw New NotSupportedException()
        End Function
        Public Function GetDocument(documentName As String) As SolbeLia.Interfaces.Cad.IDocument Implements IDocumentDataAdapter.GetDocument
            Throw New NotSupportedException()
        End Function
        Public Function GetReferencingDocuments(document As IDocumentInfo) As IDocumentInfo() Implements IDocumentDataAdapter.GetReferencingDocuments
            Throw New NotSupportedException()
        End Function
        Public Function GetReferencedDocuments(document As IDocumentInfo) As IDocumentInfo() Implements IDocumentDataAdapter.GetReferencedDocuments
            Throw New NotSupportedException()
        End Function
        Public Function GetConfigurations(document As IDocumentInfo) As ConfigurationInfoCollection Implements IDocumentDataAdapter.GetConfigurations
            Throw New NotSupportedException()
        End Function
        Public Function GetFeatures(document As IDocumentInfo) As FeatureInfoCollection Implements IDocumentDataAdapter.GetFeatures
            Throw New NotSupportedException()
        End Function
        Public Function GetFeatures(feature As IFeatureInfo) As FeatureInfoCollection Implements IDocumentDataAdapter.GetFeatures
            Throw New NotSupportedException()
        End Function
        Public Function GetParameters(feature As IFeatureInfo) As ParameterInfoCollection Implements IDocumentDataAdapter.GetParameters
            Throw New NotSupportedException()
        End Function
        Public Function GetParameterValue(parameter As IParameterInfo, configuration As IConfigurationInfo) As SolbeLia.Interfaces.Cad.ParameterValue Implements IDocumentDataAdapter.GetParameterValue
            Throw New NotSupportedException()
        End Function
        Public Function SetParameterValue(parameter As IParameterInfo, configuration As IConfigurationInfo, newValue As SolbeLia.Interfaces.Cad.ParameterValue) As Boolean Implements IDocumentDataAdapter.SetParameterValue
            Throw New NotSupportedException()
        End Function
        Public Function CommitChanges(document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.CommitChanges
            Throw New NotSupportedException()
        End Function
        Public Function CloseConnection(document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.CloseConnection
            Throw New NotSupportedException()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Class
