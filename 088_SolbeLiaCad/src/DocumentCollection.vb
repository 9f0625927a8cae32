Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Windows.Threading

Imports SolbeLia.Data.DataSource
Imports SolbeLia.Exceptions
Imports SolbeLia.Interfaces

Imports Cws = SolbeLia
Imports EntLib = SolbeLia.EnterpriseLibrary


''' <summary>
''' Represents a collection of documents which may exist in a
''' session. 
''' </summary>
''' <remarks>
''' Manages access to the data in each document.
''' </remarks>
<ComDefaultInterface(GetType(IDocumentCollection)), _
ClassInterface(ClassInterfaceType.None)> _
Partial Public Class DocumentCollection
    Inherits ObservableCollection(Of Document)
    Implements IDocumentCollection
    Implements IDisposable



#Region " Fields "
    ''' <summary>
    ''' The dispatcher active during construction
    ''' of the current instance (i.e. ui thread).
    ''' </summary>
    Private _dispatcher As Dispatcher

    ''' <summary>
    ''' Contains the services used by this instance.
    ''' </summary>
    Private _services As IServiceContainer

    ''' <summary>
    ''' Contains all known parameter definitions.
    ''' </summary>
    Private _parameterDefinitionManager As New ParameterDefinitionManager(Nothing)

    ''' <summary>
    ''' Adapts the methods to the specific data source.
    ''' </summary>
    Private WithEvents _dataAdapter As IDocumentDataAdapter

    ''' <summary>
    ''' Contains the requested but not committed 
    ''' changes.
    ''' </summary>
    Private _uncommittedChanges As New ParameterValueCollection

    ''' <summary>
    ''' special field added to perform a detection of the change of the material, and take into account the matieralData Parameter
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MaterialDataParameterFullName As String = "Material@ObveVikMaterialData"

    ''' <summary>
    ''' List used to store the configurtion behaviour of SpecialAttributes depending on the material change
    ''' </summary>
    ''' <remarks></remarks>
    Private _specialAttributesForMaterialChanges As New SpecialAttributeCollection()

    ''' <summary>
    ''' Proxy for the document collection containing
    ''' the material parameters and their current 
    ''' configuration behaviour
    ''' </summary>
    ''' <remarks></remarks>
    Public Class MaterialParameterBehaviourVector
        Private _materialParameter As Parameter

        Private _behaviour As ConfigurationBehavior

        Public Property MaterialParameter() As Parameter
            Get
                Return _materialParameter
            End Get
            Set(ByVal value As Parameter)
                _materialParameter = value
            End Set
        End Property

        Public Property Behaviour() As ConfigurationBehavior
            Get
                Return _behaviour
            End Get
            Set(ByVal value As ConfigurationBehavior)
                _behaviour = value
            End Set
        End Property


        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is MaterialParameterBehaviourVector Then
                Dim behaviour As MaterialParameterBehaviourVector = CType(obj, MaterialParameterBehaviourVector)
                If Me.MaterialParameter.Definition Is Nothing Or behaviour.MaterialParameter.Definition Is Nothing Then
                    Return False
                End If
            Else
                Return False
            End If
        End Function


    End Class

    ''' <summary>
    ''' Collection of special attribute vectors.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class SpecialAttributeCollection
        Inherits Generic.List(Of SpecialAttributeVector)


        ''' <summary>
        ''' Matches by the overridden Equals, the same rule List.Contains applies.
        ''' </summary>
        Friend Function ContainsVector(ByVal v As SpecialAttributeVector) As Boolean
            For Each vector As SpecialAttributeVector In Me
                If vector.Equals(v) Then
                    Return True
                End If
            Next

            Return False
        End Function

    End Class


    ''' <summary>
    ''' Proxy for the special attribute edited by the ui
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class SpecialAttributeVector
        Private _document As Document

        Private _configuration As Configuration

        ''' <summary>
        ''' A vector starts at NULL, so it stays outside both commit groups until a behaviour is
        ''' assigned.
        ''' </summary>
        Private _configurationBehaviour As ConfigurationBehavior = ConfigurationBehavior.NULL

        Public Property Document() As Document
            Get
                Return _document
            End Get
            Set(ByVal value As Document)
                _document = value
            End Set
        End Property

        Public Property Configuration() As Configuration
            Get
                Return _configuration
            End Get
            Set(ByVal value As Configuration)
                _configuration = value
            End Set
        End Property

        Public Property ConfigurationBehaviour() As ConfigurationBehavior
            Get
                Return _configurationBehaviour
            End Get
            Set(ByVal value As ConfigurationBehavior)
                _configurationBehaviour = value
            End Set
        End Property

        ''' <summary>
        ''' Configuration Nothing means a document-level attribute. Any configuration makes it
        ''' configuration-specified.
        ''' </summary>
        Public Sub SetDefautConfigurationBehaviour()
            If Me.Configuration Is Nothing Then
                Me.ConfigurationBehaviour = ConfigurationBehavior.CONFIGURATIONINDEPENDS
            Else
                Me.ConfigurationBehaviour = ConfigurationBehavior.CONFIGURATIONSPECIFIED
            End If
        End Sub

        ''' <summary>
        ''' Compares Document and Configuration by reference, not by content, together with the
        ''' behaviour. Vectors built from different parameters of the same document and
        ''' configuration are equal.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If Not TypeOf obj Is SpecialAttributeVector Then
                Return False
            Else

                Dim vector As SpecialAttributeVector = CType(obj, SpecialAttributeVector)
                If Me.Document Is vector.Document Then
                    If Me.Configuration Is vector.Configuration Then

                        If Me.ConfigurationBehaviour = vector.ConfigurationBehaviour Then
                            Return True
                        End If
                    End If
                End If
            End If


            Return False
        End Function


    End Class

#End Region

#Region " Constructor "
    ''' <summary>
    ''' Creates a new instance bound to the dispatcher
    ''' of the current thread.
    ''' </summary>
    Public Sub New()
        ' Captures the dispatcher of the constructing thread, so the instance should be
        ' created on the UI thread.
        _dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' The dispatcher of the thread which created
    ''' this instance.
    ''' </summary>
    Friend ReadOnly Property Dispatcher() As Dispatcher
        Get
            Return _dispatcher
        End Get
    End Property

    ''' <summary>
    ''' Assigned the services used by this instance.
    ''' </summary>
    Public Property Services() As IServiceContainer
        Get
            Return _services
        End Get
        Set(ByVal value As IServiceContainer)
            _services = value
        End Set
    End Property

    ''' <summary>
    ''' Assigned the collection of known ParameterDefinitions
    ''' </summary>
    Public Property ParameterDefinitions() As ParameterDefinitionManager
        Get
            Return _parameterDefinitionManager
        End Get
        Set(ByVal value As ParameterDefinitionManager)
            _parameterDefinitionManager = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the adapter to the data source.
    ''' </summary>
    Public Property DataAdapter() As IDocumentDataAdapter Implements IDocumentCollection.DataAdapter
        Get
            Return _dataAdapter
        End Get
        Set(ByVal value As IDocumentDataAdapter)
            _dataAdapter = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the specified document
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal fileName As String) As Document _
    Implements IDocumentCollection.Item
        Get

            ' A disposed instance returns Nothing instead of throwing, and never creates a
            ' document.
            If IsDisposed Then
                Return Nothing
            End If

            Dim document As Document = Nothing
            ' Only file names are compared, without their folders and with case. Two paths
            ' that end in the same file name therefore resolve to the same document.
            Dim linqQuery = From d In Me _
                            Where IO.Path.GetFileName(d.FileName).Equals(IO.Path.GetFileName(fileName)) _
                            Select d
            If linqQuery.Count > 0 Then
                document = linqQuery(0)
            End If

            ' If a document doesn't exist for the specified 
            ' file name, create one, invalidate it, and add
            ' it to this collection
            If document Is Nothing Then

                ' Create a document with the specified file
                ' name.
                Dim newdoc As Document = CreateDocument(fileName)
                document = newdoc

                ' Invalidate the document

                document.Invalidate()

                ' Add the document to this collection so it can be 
                ' shared among other areas of the application.

                Me.Add(document)

            End If

            ' Apart from the disposed case, the getter never returns Nothing. Reading it for
            ' an unknown name adds a document, and that add raises CollectionChanged.
            Return document

        End Get
    End Property


    ''' <summary>
    ''' Provides the number of changes 
    ''' not yet commited
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UncommittedChangesCount() As Integer Implements IDocumentCollection.UncommittedChangesCount
        Get
            ' Counted from each document's own pending list, not from _uncommittedChanges. The
            ' two can differ because the shared set skips duplicates and is emptied on commit
            ' and reset.
            Dim count As Integer = (From d As Document In Me Select n = d.UncommittedParameters.Count()).Sum()

            Return count
        End Get
    End Property

    ''' <summary>
    ''' Provides the uncommitted changes as a parameter
    ''' value collection.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UncommittedChanges() As ParameterValueCollection Implements IDocumentCollection.UncommittedChanges
        Get
            ' Returns the live collection, not a copy; changes made through it affect this
            ' instance.
            Return _uncommittedChanges
        End Get
    End Property


#End Region

#Region " Methods "


    ''' <summary>
    ''' Verifies if a document exists based on 
    ''' its file name.
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ContainsKey(ByVal fileName As String) As Boolean Implements IDocumentCollection.ContainsKey
        Dim linqQuery = From d In Me _
                        Where d.FileName.Equals(IO.Path.GetFileName(fileName)) _
                        Select d

        If linqQuery.Count > 0 Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Verifies if a document exists based on 
    ''' its file name.
    ''' If so, remove it. 
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <remarks></remarks>
    Private Sub RemoveKey(ByVal fileName As String)
        Dim linqQuery = From d In Me _
                        Where d.FileName.Equals(fileName) _
                        Select d

        If linqQuery.Count > 0 Then
            For Each doc As Document In linqQuery.ToArray
                Remove(doc)
            Next

        End If
    End Sub


    ''' <summary>
    ''' Adds handlers based on changes in the this 
    ''' collection.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnCollectionChanged(ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' Observers are notified before handlers are attached or detached. Documents created
        ' inside Item are hooked here too, through Add.
        MyBase.OnCollectionChanged(e)

        Select Case e.Action

            Case NotifyCollectionChangedAction.Add, _
                NotifyCollectionChangedAction.Replace
                For Each doc As Document In e.NewItems
                    AddHandlers(doc)
                Next doc

            Case NotifyCollectionChangedAction.Remove
                For Each doc As Document In e.OldItems
                    RemoveHandlers(doc)
                Next doc

        End Select

    End Sub

    ''' <summary>
    ''' A Reset carries no old items, so a clear through the base type detaches the documents here.
    ''' </summary>
    Protected Overrides Sub ClearItems()
        Dim oldItems As Document() = Me.ToArray
        MyBase.ClearItems()
        For Each doc As Document In oldItems
            RemoveHandlers(doc)
        Next doc
    End Sub


    ''' <summary>
    ''' Adds event handlers to a particular 
    ''' document.
    ''' </summary>
    ''' <param name="document"></param>
    ''' <remarks></remarks>
    Private Sub AddHandlers(ByVal document As Document)


        ' Adding a document after disposal throws from inside the Add notification, after the
        ' document is already in the list.
        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If

        AddHandler document.UncommittedParameters.CollectionChanged, _
              AddressOf UncommittedChangesChangedHandler

        AddHandler document.ParameterValues.ParameterValueChanged, AddressOf ParameterValueChangedHandler
    End Sub

    ''' <summary>
    ''' Removes event handlers from a particular 
    ''' document.
    ''' </summary>
    ''' <param name="document"></param>
    ''' <remarks></remarks>
    Private Sub RemoveHandlers(ByVal document As Document)

        ' Dispose removes documents before it sets _isDisposed, so this check does not fire
        ' during disposal.
        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If

        RemoveHandler document.UncommittedParameters.CollectionChanged, _
              AddressOf UncommittedChangesChangedHandler

        RemoveHandler document.ParameterValues.ParameterValueChanged, AddressOf ParameterValueChangedHandler

    End Sub


    ''' <summary>
    ''' verifies if this parameter is a material parameter
    ''' </summary>
    ''' <param name="pv">The parameter to evaluate</param>
    ''' <returns>true if its a material parameter; 
    ''' false if not</returns>
    Private Function IsMaterialParameter(ByVal pv As Parameter) As Boolean


        ' A prefix test, ignoring case, so longer full names that start with the material data
        ' name also count.
        If Not pv.Definition Is Nothing _
            AndAlso pv.Definition.FullName.StartsWith(MaterialDataParameterFullName, StringComparison.InvariantCultureIgnoreCase) Then


            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' will return the current behaviour of this instance
    ''' </summary>
    ''' <param name="pv">The material parameter (use ta isfeatureparameter method before calling)</param>
    ''' <returns>a configuration behaviour</returns>
    Private Function GetCurrentBehaviour(ByVal pv As Parameter) As ConfigurationBehavior
        ' Any missing link in the definition → feature → document chain yields NULL rather
        ' than throwing.
        If pv.Definition Is Nothing OrElse
             pv.Definition.Feature Is Nothing OrElse pv.Definition.Feature.Document Is Nothing Then
            Return ConfigurationBehavior.NULL
        End If

        Dim behaviour As ConfigurationBehavior = CType(pv.Definition.Feature.Document, Document).Behavior

        Return behaviour
    End Function

    ''' <summary>
    ''' will remove the parameter from the dictionnary according to its behaviour
    ''' </summary>
    ''' <param name="p">The material parameter (use ta isfeatureparameter method before calling)</param>
    Private Sub RemoveMaterialBehaviour(ByVal p As Parameter)

        ' Only the two listed behaviours act. NULL, returned when the definition chain is
        ' incomplete, leaves the list unchanged.
        Select Case GetCurrentBehaviour(p)
            Case ConfigurationBehavior.CONFIGURATIONINDEPENDS
                Dim vector As SpecialAttributeVector = GetSpecialAttributeVector(p)
                If Not vector Is Nothing Then
                    vector.ConfigurationBehaviour = ConfigurationBehavior.CONFIGURATIONINDEPENDS
                    ' The vector is a new instance, so Contains and Remove find the stored
                    ' entry by value: same Document and Configuration references and the
                    ' behaviour just assigned. The behaviour must be set first or nothing
                    ' matches.
                    If _specialAttributesForMaterialChanges.Contains(vector) Then
                        _specialAttributesForMaterialChanges.Remove(vector)
                    End If
                End If

            Case ConfigurationBehavior.CONFIGURATIONSPECIFIED
                Dim vector As SpecialAttributeVector = GetSpecialAttributeVector(p)

                If Not vector Is Nothing Then
                    vector.ConfigurationBehaviour = ConfigurationBehavior.CONFIGURATIONSPECIFIED
                    If _specialAttributesForMaterialChanges.Contains(vector) Then
                        _specialAttributesForMaterialChanges.Remove(vector)
                    End If
                End If
        End Select

    End Sub


    ''' <summary>
    ''' will add the parameter to the dictionnary according to its behaviour
    ''' </summary>
    ''' <param name="p">The material parameter (use ta isfeatureparameter method before calling)</param>
    Private Sub StoreMaterialBehaviour(ByVal p As Parameter)

        ' Mirror of RemoveMaterialBehaviour. The behaviour is set before Contains so a
        ' duplicate by value is not added again.
        Select Case GetCurrentBehaviour(p)
            Case ConfigurationBehavior.CONFIGURATIONINDEPENDS
                Dim vector As SpecialAttributeVector = GetSpecialAttributeVector(p)
                If Not vector Is Nothing Then
                    vector.ConfigurationBehaviour = ConfigurationBehavior.CONFIGURATIONINDEPENDS
                    If Not _specialAttributesForMaterialChanges.Contains(vector) Then
                        _specialAttributesForMaterialChanges.Add(vector)
                    End If
                End If

            Case ConfigurationBehavior.CONFIGURATIONSPECIFIED
                Dim vector As SpecialAttributeVector = GetSpecialAttributeVector(p)

                If Not vector Is Nothing Then
                    vector.ConfigurationBehaviour = ConfigurationBehavior.CONFIGURATIONSPECIFIED
                    If Not _specialAttributesForMaterialChanges.Contains(vector) Then
                        _specialAttributesForMaterialChanges.Add(vector)
                    End If
                End If
        End Select

    End Sub


    ''' <summary>
    ''' Reacts to changes to the uncommitted changes within 
    ''' documents by updating the uncommitted changes set.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UncommittedChangesChangedHandler(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If

        ' Retrieve any parameters which where added.
        If e.NewItems IsNot Nothing Then

            ' A parameter already in the shared set is not added twice. Material parameters
            ' are recorded even when already present.
            For Each param As Parameter In e.NewItems

                If IsMaterialParameter(param) Then

                    StoreMaterialBehaviour(param)
                End If
                If Not _uncommittedChanges.Contains(param) Then
                    _uncommittedChanges.Add(param)

                End If
            Next

        End If

        ' Retrieve any parameters which were removed.
        ' ----------------------------------------------------

        If e.OldItems IsNot Nothing Then
            ' Mirrors the addition: the material behaviour entry and the shared entry are both
            ' dropped.
            For Each param As Parameter In e.OldItems
                If IsMaterialParameter(param) Then
                    RemoveMaterialBehaviour(param)

                End If

                If _uncommittedChanges.Contains(param) Then
                    _uncommittedChanges.Remove(param)
                End If
            Next
        End If

    End Sub

    Public Event DocumentParameterValueChanged(ByVal sender As Object, ByVal e As ParameterValueChangedEventArgs)

    Private Sub ParameterValueChangedHandler(ByVal sender As Object, ByVal e As ParameterValueChangedEventArgs)
        ' Passes the original sender on, so listeners see the document's value collection
        ' rather than this collection.
        RaiseEvent DocumentParameterValueChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Gets a selection from 
    ''' the Selection Info.
    ''' </summary>
    ''' <param name="info">Interface used to access the selection</param>
    ''' <returns>Instance corresponding to the selection 
    ''' information.</returns>
    ''' <remarks></remarks>
    Public Function GetSelectionBySelectionInfo(ByVal info As ISelectionInfo) As ISelection Implements IDocumentCollection.GetSelectionBySelectionInfo

        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If


        Dim component As Component = Nothing
        Dim documentFileName As String = info.DocumentFileName
        Dim componentFileName As String = info.ComponentFileName
        Dim nativeIdentifier As Object = info.NativeIdentifier
        Dim name As String = info.Name
        Dim parentFeatureName As String = info.ParentFeatureName

        Dim configurationName As String = info.ReferencedConfiguration

        ' Determine the document. If there is no component
        ' name, default to the document specified.
        ' ------------------------------------------------------------

        Dim fileName As String = componentFileName
        ' ComponentFileName must not be Nothing, since Equals is called on it. An empty value
        ' falls back to the document file name.
        If fileName.Equals(String.Empty) Then
            fileName = documentFileName
        End If

        ' An unknown file name adds a new, invalidated document to the collection.
        Dim doc As Document = Me.Item(fileName)
        Dim config As Configuration = doc.GetConfiguration(configurationName)

        ' Mask out all the option bits. In order to handle SolidWorks
        ' configuration behavior, replace any occurances of
        ' Configuration Dependent with 
        ' Configuration Independent. Where appropriate, use the 
        ' Component's configuration to retrieve the feature
        ' definition at the InfoSet level at which the 
        ' configuration applies.
        ' ------------------------------------------------------------
        Dim selectionType As SelectionType = info.Type
        ' Clears the Include option bits so the Select Case below matches the base selection
        ' type alone.
        selectionType = selectionType And Not (SelectionType.IncludeChildFeatures Or _
                           SelectionType.IncludeComponents Or _
                           SelectionType.IncludeNotes Or _
                           SelectionType.IncludeSubFeatures Or _
                           SelectionType.IncludeSubNotes)

        Select Case selectionType
            Case SelectionType.RootDocumentIndependent
                component = New RootComponent(doc, config, info)

            Case SelectionType.RootDocumentDependent
                component = New RootComponent(doc, config, info)

            ' VB cases do not fall through. ComponentDocument, InitialState and Configuration
            ' leave component Nothing, and the method returns Nothing.
            Case SelectionType.ComponentDocument
            Case SelectionType.Assembly

                ' Feature names are matched exactly, with case, and only the first parent
                ' match is searched for the child.
                Dim parentQuery = From f In doc.FeatureDefinitions _
                                  Where f.Name.Equals(parentFeatureName) _
                                  Select f

                If parentQuery.Count > 0 Then

                    Dim componentQuery = From f In parentQuery(0).ChildFeatures _
                                         Where f.Name.Equals(name) _
                                         Select f

                    If componentQuery.Count > 0 Then

                        component = New Component(doc, componentQuery.First, config, info)

                    End If

                End If
            Case SelectionType.InitialState
            Case SelectionType.Configuration
        End Select

        ' Nothing is returned as is when no component could be built.
        If component IsNot Nothing Then
            component.UpdateComponents(False)
        End If

        Return component

    End Function

    ''' <summary>
    ''' Verifies if the parameter has a initialized document
    ''' and feature,according that tell us this parameter can be 
    ''' a Special Prperty
    ''' </summary>
    ''' <param name="param">the parameter to evaluate</param>
    ''' <returns>a special attribute vector , nothing if this parameter 
    ''' can't be a special attribute</returns>
    ''' <remarks></remarks>
    Private Function GetSpecialAttributeVector(ByVal param As Parameter) As SpecialAttributeVector
        ' Returns a new vector with behaviour NULL on every call, or Nothing if the
        ' definition, feature or document is missing. The caller must assign the behaviour.
        If Not param.Definition Is Nothing AndAlso _
                Not param.Definition.Feature Is Nothing AndAlso _
               Not param.Definition.Feature.Document Is Nothing Then
            Dim vector As New SpecialAttributeVector
            vector.Configuration = param.Configuration
            vector.Document = param.Definition.Feature.Document
            Return vector
        End If


        Return Nothing

    End Function

    ''' <summary>
    ''' Verifies if the parameter is a 
    ''' summary info parameter
    ''' </summary>
    ''' <param name="param">the parameter to evalutate</param>
    ''' <returns>true if parameter is a summary info parameter,
    ''' false if not</returns>
    ''' <remarks></remarks>
    Private Function IsSummaryInfoParameter(ByVal param As Parameter) As Boolean

        If param.Definition Is Nothing OrElse param.Definition.Feature Is Nothing Then
            Return False
        End If

        Dim kind As FeatureType = param.Definition.Feature.Type
        ' Both flags must be set; a feature with only one of them is not a summary info
        ' parameter.
        If (kind And (FeatureType.FileEquationsState Or FeatureType.DefaultSummaryInfoData)) = _
            (FeatureType.FileEquationsState Or FeatureType.DefaultSummaryInfoData) Then

            Return True

        End If
        Return False
    End Function
    ''' <summary>
    ''' verifies if the parameter is used to configuration specificity
    ''' </summary>
    ''' <param name="param">the parameter to evaluate</param>
    ''' <returns>true : the parameter is used in configuration specificaity ,
    ''' false :  the parameter is not used in configuration specificaity </returns>
    ''' <remarks></remarks>
    Private Function IsConfigurationSpecificityParameter(ByVal param As Parameter) As Boolean
        If param.Definition Is Nothing Then
            Return False
        End If
        If param.Definition Is Nothing OrElse param.Definition.Feature Is Nothing Then
            Return False
        End If

        Dim kind As FeatureType = param.Definition.Feature.Type
        ' Both flags must be set, and the definition name must match ignoring case.
        If (kind And (FeatureType.ObveVik Or FeatureType.OptionBox)) = _
            (FeatureType.ObveVik Or FeatureType.OptionBox) Then

            If String.Equals(param.Definition.Name, "ObveVikConfigurationBehavior", StringComparison.InvariantCultureIgnoreCase) Then

                Return True

            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' a sepcial method to test changes for material parameters
    ''' </summary>
    ''' <param name="param">param the Parameter to evaluate</param>
    ''' <returns>true if this feature is a material parameter feature
    ''' false if not</returns>
    ''' <remarks></remarks>
    Public Function IsMateriaParameterFeature(ByVal param As Parameter) As Boolean

        If Not param.Definition Is Nothing AndAlso Not param.Definition.Feature Is Nothing Then

            ' All three flags must be present together for a match.
            If (param.Definition.Feature.Type And (FeatureType.ObveVik Or FeatureType.MaterialData Or FeatureType.MaterialProperties)) = _
                (FeatureType.ObveVik Or FeatureType.MaterialData Or FeatureType.MaterialProperties) Then
                Return True
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Public method to let the UI Layer Know if there is material changes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasMaterialChanges() As Boolean

        For Each param In Me.UncommittedChanges
            If IsMateriaParameterFeature(param) Then

                Return True

            End If
        Next
        Return False

    End Function
    ''' <summary>
    ''' Special method called during a commit to set the values for sepcial attributes
    ''' </summary>
    ''' <param name="specialAttributeDefinitions">
    ''' Retrieve from the UI ,it Contains all the SpecialAttributes to set
    ''' from the value table of the UI</param>
    ''' <remarks>Due to the introduction of new auto-added parameters in the activeXEngine
    ''' on companion and component workbooks , it's compulsary to set also these parameters.
    ''' It also depends if the commit is comming from the Ui or from the activeXEngine.</remarks>
    Public Sub SetSpecialAttributes(ByVal specialAttributeDefinitions As Dictionary(Of String, String))

        ' Each independent or dependent vector is written once for every changed path and
        ' every attribute key, so the work grows as vectors × paths × keys.
        Dim parametersToSet As New SpecialAttributeCollection

        Dim parametersToUpdate As New List(Of String)
        'store the real parmaters by NAME , not paths to update from the engine

        For Each param As Parameter In UncommittedChanges
            ' We know that sepcial attributes can't be nulll,
            'feature parameter or material parameter,so test that
            If param.Definition IsNot Nothing AndAlso Not IsMaterialParameter(param) AndAlso Not IsSummaryInfoParameter(param) AndAlso
                Not IsConfigurationSpecificityParameter(param) Then
                ' Keeps the part of the full name from the first "@" onward, "@" included, so
                ' "a@b@c" gives the key "@b@c". A name with no "@" makes IndexOf return -1,
                ' and Substring(-1) throws.
                Dim fullPathKey As String = param.Definition.FullName.Substring(param.Definition.FullName.IndexOf("@"))

                If Not parametersToUpdate.Contains(fullPathKey) Then

                    ' The vector must contain all parameters which have changed
                    parametersToUpdate.Add(fullPathKey)
                End If


                Dim vector As SpecialAttributeVector = GetSpecialAttributeVector(param)
                If Not vector Is Nothing Then

                    'by default we assume that this new parameter is not configuration specific
                    vector.SetDefautConfigurationBehaviour()
                    ' Contains compares by value through the overridden Equals, so parameters
                    ' from the same document and configuration collapse into one vector.
                    If Not parametersToSet.Contains(vector) Then
                        parametersToSet.Add(vector)

                    End If

                End If
            End If
        Next

        'a supplementar method uste to update properties if 
        'special attributes depending on the material
        For Each vector As SpecialAttributeVector In _specialAttributesForMaterialChanges

            ' List.Contains uses the overridden Equals, so a material vector equal in
            ' document, configuration and behaviour to one already collected is not added
            ' twice.
            If Not parametersToSet.Contains(vector) Then
                parametersToSet.Add(vector)
            End If
        Next

        'now get the configuration dependant / independent special attributes according to the material changed
        Dim independantSpecialAttributesVector = From v As SpecialAttributeVector In parametersToSet.AsEnumerable _
                                                 Where v.ConfigurationBehaviour = ConfigurationBehavior.CONFIGURATIONINDEPENDS

        Dim dependantSpecialAttributesVector = From v As SpecialAttributeVector In parametersToSet.AsEnumerable _
                                               Where v.ConfigurationBehaviour = ConfigurationBehavior.CONFIGURATIONSPECIFIED

        'iterate through independant special attributes
        For Each vector As SpecialAttributeVector In independantSpecialAttributesVector

            ' Make sure each parameter is in the correct format
            For Each paramPath As String In parametersToUpdate

                'special attributes parameters are at document level ,they can't be documentparameters
                If paramPath.Contains("ObveVikMaterialData") Then Continue For

                For Each sa As String In specialAttributeDefinitions.Keys
                    'materials parameters are filtered on drawingDoc (and the only enuerated documents containing material parameter are SW part ,Assembly an drawing)
                    ' so if a drawing is commit, and the feature is material,we have to avoid that case. When the commit is comming from
                    ' the drawing , material properties config dependant should be never used and modified

                    If sa.Equals("SW-Material", StringComparison.InvariantCultureIgnoreCase) And vector.Document.Type = DocumentType.DRAWING _
                       Or (vector.Document.Type = DocumentType.UNRESOLVED) Then
                        Continue For
                    End If
                    ' act the same for each configuration specific propertie , see at the end of this loop for the details

                    Dim featureFullName As String = specialAttributeDefinitions.Item(sa)
                    'Add the name of the special property to the name of the document parameter
                    Dim parameterPath As String = featureFullName + paramPath
                    Dim key As String = sa
                    ' With a key path of "K@F" and a changed path of "@b@c", parameterPath is
                    ' "K@F@b@c", which splits into four parts, and pName(2) is "b". That third
                    ' part must name a feature of the document, compared without case. If it
                    ' does, the key becomes the attribute name plus "@@@b". If not, this
                    ' attribute and path pair is skipped.
                    Dim pName() As String = parameterPath.Split("@")
                    If pName.Length > 2 Then
                        Dim str As New stringHolder()
                        str.str = pName(2)
                        Dim union = From f As FeatureDefinition In vector.Document.FeatureDefinitions _
                                    Where f.Name.Equals(str.str, StringComparison.InvariantCultureIgnoreCase) _
                                    Select f
                        If Not union Is Nothing AndAlso union.Count > 0 Then
                            key = key + "@@@" + str.str
                        Else
                            Continue For
                        End If
                    End If
                    ' With no configuration passed, this resolves the document-level
                    ' parameter, so one value covers all configurations.
                    Dim p As IParameter = vector.Document.Parameter(parameterPath)
                    Dim newValue As New ParameterValue()
                    ' The empty configuration selects the "name@file" form of the expression.
                    newValue.Expression = GetSpecialPropertyExpression(key, String.Empty, vector.Document.FileName)

                    p.Value = newValue

                Next
            Next
        Next

        'before iterate through dependant special attributes
        ' it's important to note that in a commit, if a special attribute is configuration dependent, its parameter is created in all the current
        ' known configuration of the document ,even configuration "default"
        For Each vector As SpecialAttributeVector In dependantSpecialAttributesVector

            ' Make sure each parameter is in the correct format
            For Each paramPath As String In parametersToUpdate


                For Each sa As String In specialAttributeDefinitions.Keys
                    ' Here the attribute key is tested, not the parameter path.
                    If sa.Contains("ObveVikMaterialData") Then Continue For
                    'materials parameters are filtered on drawingDoc (and the only enuerated documents containing material parameter are SW part ,Assembly an drawing)
                    ' so if a drawing is commit, and the feature is material,we have to avoid that case. When the commit is comming from
                    ' the drawing , material properties config dependant should be never used and modified
                    If sa.Equals("SW-Material", StringComparison.InvariantCultureIgnoreCase) And vector.Document.Type = DocumentType.DRAWING _
                      Or (vector.Document.Type = DocumentType.UNRESOLVED) Then
                        Continue For
                    End If
                    Dim featureFullName As String = specialAttributeDefinitions.Item(sa)
                    'Add the name of the special property to the name of the document parameter
                    Dim parameterPath As String = featureFullName + paramPath
                    Dim key As String = sa
                    ' Same key construction as in the independent loop: the third "@" part
                    ' must match a feature name in the document, or the pair is skipped.
                    Dim pName() As String = parameterPath.Split("@")
                    If pName.Length > 2 Then
                        Dim str As New stringHolder()
                        str.str = pName(2)
                        Dim union = From f As FeatureDefinition In vector.Document.FeatureDefinitions _
                                    Where f.Name.Equals(str.str, StringComparison.InvariantCultureIgnoreCase) _
                                    Select f
                        If Not union Is Nothing AndAlso union.Count > 0 Then
                            key = key + "@@@" + str.str
                        Else
                            Continue For
                        End If
                    End If
                    ' Resolves the parameter inside the vector's own configuration, so each
                    ' configuration gets its own value.
                    Dim p As IParameter = vector.Document.Parameter(parameterPath, vector.Configuration)
                    Dim newValue As New ParameterValue()
                    ' Passing the configuration name selects the "name@@configuration@file"
                    ' form; a material vector without a configuration takes the "name@file" form.
                    newValue.Expression = GetSpecialPropertyExpression(key, vector.Configuration?.Name, vector.Document.FileName)

                    p.Value = newValue

                Next
            Next
        Next

    End Sub
    ''' <summary>
    ''' Retrieve the value contained in the defineSpecialproperty 
    ''' for this parameter if existing
    ''' </summary>
    ''' <param name="specialPropertyName">the name of the special parameter</param>
    ''' <param name="configuration">the configuration</param>
    ''' <param name="fileName">the name of the document </param>
    ''' <returns>The text of the parameter</returns>
    ''' <remarks></remarks>
    Public Function GetSpecialPropertyExpression(ByVal specialPropertyName As String, ByVal configuration As String, ByVal fileName As String) As String

        Dim valueText As String = String.Empty
        If String.IsNullOrEmpty(configuration) Then
            ' With name "K" and file "doc1", the result is "K@doc1" wrapped in literal double
            ' quotes. A configuration that is Nothing or empty takes this branch.
            valueText = """" + specialPropertyName + "@" + fileName + """"
        Else
            ' With configuration "Cfg", the result is "K@@Cfg@doc1" in double quotes. The "@@"
            ' separates the configuration from the name.
            valueText = """" + specialPropertyName + "@@" + configuration + "@" + fileName + """"
        End If


        Return valueText

    End Function

    ''' <summary>
    ''' Commits the changes to all documents
    ''' which need to be submitted.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CommitChanges() Implements IDocumentCollection.CommitChanges

        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If

        ' Iterates over a snapshot, so the loop is not affected if the collection changes
        ' while documents are committed. A failure is rethrown after the Finally block, which
        ' stops the loop, so later documents are not committed on that call.
        For Each doc As Document In Me.ToArray
            If doc.HasUncommittedChanges Then

                Try

                    ' Open the document connection, commit and save the
                    ' changes, and close the connection.

                    doc.OpenConnection()
                    doc.CommitChanges()
                    doc.Save()

                Catch ex As Exception
                    Throw

                Finally

                    ' Runs even when OpenConnection or CommitChanges threw, so the connection
                    ' is closed and the document is invalidated on both success and failure.
                    doc.CloseConnection()

                    ' Invalidate the document and clear the uncommitted
                    ' changes.

                    doc.Invalidate()
                    ' Empties the whole shared set, not just this document's part. The first
                    ' document processed therefore clears entries that belong to documents
                    ' still waiting in the loop.
                    _uncommittedChanges.Clear()

                End Try
            End If
        Next doc

    End Sub

    ''' <summary>
    ''' Resets the changes to all documents
    ''' which need to be reset.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetChanges() Implements IDocumentCollection.ResetChanges

        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If

        ' Same snapshot and failure rules as CommitChanges: connection closed and document
        ' invalidated in Finally, the shared set cleared after each document, and the first
        ' failure ends the loop.
        For Each doc As Document In Me.ToArray
            If doc.HasUncommittedChanges Then

                Try

                    ' Open the document connection, reset changes,
                    ' and close the connection.

                    doc.OpenConnection()
                    doc.ResetChanges()

                Catch ex As Exception
                    Throw

                Finally

                    doc.CloseConnection()

                    ' Invalidate the document and clear the uncommitted
                    ' changes.

                    doc.Invalidate()
                    _uncommittedChanges.Clear()

                End Try
            End If
        Next doc

    End Sub

    ''' <summary>
    ''' Respond to the DocumentDestroyed event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _documentAdapter_DocumentDestroyed(ByVal sender As Object, _
                                                   ByVal e As DocumentDestroyedEventArgs) _
        Handles _dataAdapter.DocumentDestroyed

        ' There is no disposed check here. Item returns Nothing once disposed, which the IsNot
        ' Nothing test below covers.
        If e.Document Is Nothing Then
            Exit Sub
        End If

        ' The current document was destroyed.  Refresh the current workbook.
        ' From the workbook's perspective, the document was modified.  The 
        ' reason to refresh at this point is that data for this document may 
        ' have been copied to the clipboard from the Document Writer command.
        ' --------------------------------------------------------------------

        Dim currentDocument As Document = Me.Item(e.Document.FileName)

        ' Make sure all changes get discarded.

        If currentDocument IsNot Nothing AndAlso
            currentDocument.HasUncommittedChanges Then
            EntLib.Logging.LogVerbose("Resetting uncommitted changes...")
            currentDocument.ResetChanges()
        End If

    End Sub

    ''' <summary>
    ''' Remove all documents from the internal 
    ''' collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shadows Sub Clear()

        ' Invalidate and remove each document in turn
        ' --------------------------------------------------

        For Each doc As Document In Me.ToArray
            ' Each document is invalidated before removal. Declared Shadows, so a call through
            ' the base type runs ObservableCollection.Clear instead.
            doc.Invalidate()
            Me.Remove(doc)
        Next

    End Sub


    ''' <summary>
    ''' Removes a document from the collection
    ''' </summary>
    ''' <param name="document"></param>
    ''' <remarks></remarks>
    Public Shadows Sub Remove(ByVal document As Document)

        ' Declared Shadows, so a call through an ObservableCollection reference runs the base
        ' Remove and skips the cleanup below.
        If document Is Nothing Then
            Exit Sub
        End If

        ' The base removal raises the Remove notification, which detaches this collection's
        ' handlers from the document.
        MyBase.Remove(document)
        'remove all parameters when the document is remove from the collection
        For Each param As Parameter In document.UncommittedParameters.ToArray
            If IsMaterialParameter(param) Then
                RemoveMaterialBehaviour(param)

            End If
            If _uncommittedChanges.Contains(param) Then
                _uncommittedChanges.Remove(param)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Respond to the DocumentNameChanged event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _documentAdapter_DocumentNameChanged(ByVal sender As Object, _
                                                     ByVal e As DocumentNameChangedEventArgs) _
        Handles _dataAdapter.DocumentNameChanged

        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If

        If e.Document Is Nothing Then
            Exit Sub
        End If

        ' The existence check stops Item from creating a new document for an old name that was
        ' never loaded.
        If Me.ContainsKey(e.OldName) = True Then
            Dim doc As Document = Me.Item(e.OldName)
            doc.SetFullPath(e.Document.FullPath)

        End If

    End Sub

    ''' <summary>
    ''' Respond to the EntityRenamed event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _dataAdapter_EntityRenamed(ByVal sender As Object,
                                           ByVal e As EntityRenamedEventArgs) _
        Handles _dataAdapter.EntityRenamed

        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If

        ' Item adds the document if it is unknown. Only configuration renames are handled;
        ' other entity types are ignored.
        Dim doc As Document = Me.Item(e.Document.FileName)
        Select Case e.EntityType

            Case EntityType.Configuration
                ' An unknown old configuration name is ignored.
                Dim config As Configuration = doc.GetConfiguration(e.OldName)
                If config IsNot Nothing Then
                    config.Rename(e.NewName)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Respond to the InvalidateDocument event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _documentAdapter_InvalidateDocument(ByVal sender As Object, _
                                                    ByVal e As InvalidateDocumentEventArgs) _
        Handles _dataAdapter.InvalidateDocument

        ' Ignore events without a document.
        ' --------------------------------------------------

        If IsDisposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If

        If e.Document Is Nothing Then
            Exit Sub
        End If

        ' FullPath works here because Item compares only the file-name part.
        Dim doc As Document = Me.Item(e.Document.FullPath)

        ' Handle document invalidation at the appropriate level.

        If e.Feature IsNot Nothing Then

            If e.Parameter IsNot Nothing Then

                ' Get the parameter definition corresponding to the
                ' adapter. If the corresponding feature has been 
                ' removed, there will be no parameter definition -
                ' in this case, the feature and its parameters were
                ' removed prior to invalidation. Hence, the definition
                ' must have already been removed.
                ' --------------------------------------------------

                Dim param As ParameterInfo = doc.GetParameterDefinition(e.Parameter.FullName)

                If param IsNot Nothing Then
                    ' Defined beyond the scope of the if-then
                    ' statement
                    Dim config As Configuration = Nothing

                    ' With no configuration in the event, config stays Nothing and the value
                    ' is looked up without a configuration. A configuration name the document
                    ' does not know ends the handler without invalidating anything.
                    If e.Configuration IsNot Nothing Then
                        config = doc.GetConfiguration(e.Configuration.Name)
                        If config Is Nothing Then
                            Exit Sub
                        End If
                    End If
                    Dim pv As Parameter = doc.ParameterValues(param, config)
                    pv.Invalidate()
                End If

            Else

                ' Invalidate the feature.
                ' --------------------------------------------------

                ' A feature already removed has no definition left to invalidate.
                Dim feature As FeatureDefinition = doc.GetFeatureDefinition(e.Feature.Name)
                If feature IsNot Nothing Then feature.Invalidate()

            End If
        Else

            ' Invalidate the document.
            ' --------------------------------------------------

            If doc Is Nothing = False Then
                doc.Invalidate()
            End If

        End If

    End Sub

#End Region

#Region "IDisposable"

    ''' <summary>
    ''' Central dispose method
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' A second call skips the release, and Dispose(False) only marks the instance as
        ' disposed.
        If (Not _isDisposed) Then
            If (disposing) Then

                ' Manually dispose this component.

                For Each d As Document In Me.ToArray
                    ' Remove runs before _isDisposed is set, so the handler detach in
                    ' RemoveHandlers does not throw. Each document is disposed after it leaves
                    ' the collection.
                    Remove(d)
                    d.Dispose()
                Next
                _parameterDefinitionManager = Nothing
                _uncommittedChanges.Clear()
                _specialAttributesForMaterialChanges.Clear()
                Me.DataAdapter = Nothing
                Me.Services = Nothing
            End If

        End If

        ' Set outside both If blocks, so the instance counts as disposed after any call, even
        ' one with disposing False.
        _isDisposed = True
    End Sub
    ''' <summary>
    ''' Used to signify that this instance
    ''' has been disposed.
    ''' </summary>
    ''' <remarks></remarks>
    Private _isDisposed As Boolean = False


    ''' <summary>
    ''' Implementation of IDisposable.Dispose
    ''' Do not make this method virtual.
    ''' A derived class should not be able to override this method.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)

        ' Take yourself off the Finalization queue to prevent finalization
        ' code from executing a second time.

        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Gets a value indicating whether this instance has been disposed.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

#End Region

    Private Class stringHolder
        Public str As String
    End Class


End Class
