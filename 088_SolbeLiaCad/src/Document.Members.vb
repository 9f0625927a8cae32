''' <summary>
''' What a DocumentCollection, its components and the classic edit modes read on a document: the
''' collection that holds it, the feature definitions of the collection's data adapter, the
''' parameter values with the changes not yet committed, and the configuration behavior.
''' </summary>
Partial Public MustInherit Class Document
    Implements Interfaces.IDocumentInfo

    Private _documents As DocumentCollection

    Private _featureDefinitions As FeatureDefinitionCollection

    Private ReadOnly _uncommittedParameters As New ParameterValueCollection

    Public Event Invalidated As EventHandler

    Public Event BehaviorChanged As EventHandler

    ''' <summary>
    ''' The collection that handed out this document; Nothing for a document read without one.
    ''' </summary>
    Public Property Documents As DocumentCollection
        Get
            Return _documents
        End Get
        Friend Set(ByVal value As DocumentCollection)
            _documents = value
        End Set
    End Property

    ''' <summary>
    ''' The features the data adapter of the holding collection reports, filled on each read until
    ''' a fill succeeds.
    ''' </summary>
    Public ReadOnly Property FeatureDefinitions As FeatureDefinitionCollection
        Get
            If _featureDefinitions Is Nothing Then
                _featureDefinitions = New FeatureDefinitionCollection(Me)
            End If
            If _documents IsNot Nothing Then _featureDefinitions.Fill()
            Return _featureDefinitions
        End Get
    End Property

    Public Function GetFeatureDefinition(ByVal name As String) As FeatureDefinition
        Return FeatureDefinitions(name)
    End Function

    Public Function GetParameterDefinition(ByVal parameterPath As String) As ParameterInfo
        Return CType(Me.ParameterInfo(parameterPath), ParameterInfo)
    End Function

    ''' <summary>
    ''' Nothing for an empty or unknown name.
    ''' </summary>
    Public Function GetConfiguration(ByVal name As String) As Configuration
        If String.IsNullOrEmpty(name) OrElse Not Configurations.ContainsKey(name) Then
            Return Nothing
        End If
        Return CType(Configurations(name), Configuration)
    End Function

    ''' <summary>
    ''' The parameter values of this document, one per parameter and configuration.
    ''' </summary>
    Public ReadOnly Property ParameterValues As ParameterDictionary
        Get
            Return _parameters
        End Get
    End Property

    Default Public ReadOnly Property Parameter(ByVal parameterPath As String, ByVal configuration As Configuration) As IParameter
        Get
            If configuration Is Nothing Then
                Return Me(parameterPath)
            End If
            Dim info = Me.ParameterInfo(parameterPath)
            If info Is Nothing Then
                Return Nothing
            End If
            Return Me.Parameters(info, configuration)
        End Get
    End Property

    ''' <summary>
    ''' The parameters whose value was changed and is neither committed nor reset yet.
    ''' </summary>
    Public ReadOnly Property UncommittedParameters As ParameterValueCollection
        Get
            Return _uncommittedParameters
        End Get
    End Property

    Public ReadOnly Property HasUncommittedChanges As Boolean
        Get
            Return _uncommittedParameters.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Keeps UncommittedParameters in step with the state of a parameter value.
    ''' </summary>
    Friend Sub OnParameterStateChanged(ByVal parameter As Parameter)
        If parameter.State = ParameterValueState.ChangedByUser Then
            If Not _uncommittedParameters.Contains(parameter) Then _uncommittedParameters.Add(parameter)
        ElseIf _uncommittedParameters.Contains(parameter) Then
            _uncommittedParameters.Remove(parameter)
        End If
    End Sub

    Public Overridable Sub CommitChanges()
        For Each p As Parameter In _uncommittedParameters.ToArray
            p.Commit()
        Next
    End Sub

    Public Overridable Sub ResetChanges()
        For Each p As Parameter In _uncommittedParameters.ToArray
            p.Rollback()
        Next
    End Sub

    Public Sub OpenConnection()
        OpenConnection(False)
    End Sub

    ''' <summary>
    ''' Marks the feature definitions and the parameter values to be read again.
    ''' </summary>
    Public Overridable Sub Invalidate()
        If _featureDefinitions IsNot Nothing Then _featureDefinitions.Invalidate()
        For Each key In _parameters.Keys
            Dim p = TryCast(_parameters(key.Parameter, key.Configuration), Parameter)
            If p IsNot Nothing Then p.Invalidate()
        Next
        RaiseEvent Invalidated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The configuration behavior is the stored configuration specificity: Specific reads
    ''' ConfigurationSpecific, Generic reads Model, and the others Unspecified.
    ''' </summary>
    Public Property Behavior As Interfaces.ConfigurationBehavior
        Get
            Select Case Me.ConfigurationSpecificity
                Case ConfigurationSpecificity.Specific
                    Return Interfaces.ConfigurationBehavior.ConfigurationSpecific
                Case ConfigurationSpecificity.Generic
                    Return Interfaces.ConfigurationBehavior.Model
                Case Else
                    Return Interfaces.ConfigurationBehavior.Unspecified
            End Select
        End Get
        Set(ByVal value As Interfaces.ConfigurationBehavior)
            Select Case value
                Case Interfaces.ConfigurationBehavior.ConfigurationSpecific
                    Me.ConfigurationSpecificity = ConfigurationSpecificity.Specific
                Case Interfaces.ConfigurationBehavior.Model
                    Me.ConfigurationSpecificity = ConfigurationSpecificity.Generic
                Case Else
                    Me.ConfigurationSpecificity = ConfigurationSpecificity.Default
            End Select
            RaiseEvent BehaviorChanged(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' The documents the data adapter reports as referencing this one; Nothing without an adapter.
    ''' </summary>
    Public ReadOnly Property ReferencingDocuments As IEnumerable(Of Document)
        Get
            If _documents Is Nothing OrElse _documents.DataAdapter Is Nothing Then
                Return Nothing
            End If
            Return _documents.DataAdapter.GetReferencingDocuments(Me).Select(Function(d) _documents(d.FullPath)).ToArray
        End Get
    End Property

    ''' <summary>
    ''' True when the file is marked read-only on disk.
    ''' </summary>
    Public Overridable ReadOnly Property IsReadOnly As Boolean
        Get
            Return IO.File.Exists(FullPath) AndAlso New IO.FileInfo(FullPath).IsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Activates the sheet the feature names.
    ''' </summary>
    Public Function ActivateFeature(ByVal feature As Interfaces.IFeatureInfo) As Boolean
        ActivateSheet(feature.Name)
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds this document without its sub-assemblies.
    ''' </summary>
    Public Sub EditRebuild()
        Rebuild(False)
    End Sub

#Region "IDocumentInfo"
    Private ReadOnly Property IDocumentInfo_Type As Interfaces.DocumentType Implements Interfaces.IDocumentInfo.Type
        Get
            Return CType(Me.Type, Interfaces.DocumentType)
        End Get
    End Property

    Private ReadOnly Property IDocumentInfo_FileName As String Implements Interfaces.IDocumentInfo.FileName
        Get
            Return FileName
        End Get
    End Property

    Private ReadOnly Property IDocumentInfo_FullPath As String Implements Interfaces.IDocumentInfo.FullPath
        Get
            Return FullPath
        End Get
    End Property

    Private ReadOnly Property IDocumentInfo_FileExtension As String Implements Interfaces.IDocumentInfo.FileExtension
        Get
            Return FileExtension
        End Get
    End Property

    Private ReadOnly Property IDocumentInfo_ActiveConfiguration As String Implements Interfaces.IDocumentInfo.ActiveConfiguration
        Get
            Return ActiveConfigurationName
        End Get
    End Property
#End Region

End Class
