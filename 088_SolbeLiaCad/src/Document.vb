' Provides the shared base for CAD documents: the file path, a lazily assigned id, and the
' configuration, feature and parameter collections that subclasses fill through AddFeature and the
' protected dictionaries. Parameter lookups take an "@"-separated path that ParameterInfo walks
' from the top-level features down through ChildFeatures, and the result is handed to the
' parameter dictionary together with a configuration. ConfigurationSpecificity is cached after the
' first read, which tries an attribute source first and then custom properties, while the setter
' writes custom properties and clears the attribute. Feeds go to this object's observers and then
' to the owning DocumentContext. Equality and hashing use the full path, ignoring case.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports SolbeLia.ObveVik.Activities.Api
Imports IDocument = SolbeLia.Interfaces.Cad.IDocument
Imports IConfiguration = SolbeLia.Interfaces.Cad.IConfiguration

Partial Public MustInherit Class Document
    Inherits ObservableBase(Of IDocumentFeed)
    Implements IDocument

#Region "Custom Propertie Constant"
    Public Const CustomPropertiesFeatureName As String = "CustomProperties"
#End Region

#Region "Fields"
    ''' <summary>
    ''' Filled on the first read of Id. Null until then.
    ''' </summary>
    Private _id As Integer?

    ''' <summary>
    ''' A counter shared by every Document instance. Ids are handed out in the order documents first
    ''' read Id, not the order they were created.
    ''' </summary>
    Private Shared _nextId As Integer = 0

    Private WithEvents _parameters As ParameterDictionary

    ''' <summary>
    ''' Caches the resolved specificity. Null means the getter still has to consult the behavior
    ''' sources.
    ''' </summary>
    Private _configurationSpecificity As ConfigurationSpecificity?

    ''' <summary>
    ''' True only while the ConfigurationSpecificity setter runs. It stops the getter from going
    ''' back to the behavior sources while the setter is writing to them.
    ''' </summary>
    Private _settingConfigurationSpecificityByMyself As Boolean = False

    Public Event ConfigurationSpecificityChanged As EventHandler

    ''' <summary>
    ''' The hash from GetHashCode, computed from FullPath on the first call and returned unchanged
    ''' after that.
    ''' </summary>
    Private _hash As Integer?

    Public Event PropertyChanged As PropertyChangedEventHandler Implements IDocument.PropertyChanged

    Private _isDisposed As Boolean = False

    Private _context As IDocumentContext

    ''' <summary>
    ''' Subclasses add and remove configurations here. IDocument callers only see the read-only
    ''' wrapper below.
    ''' </summary>
    Protected ReadOnly Configurations As New ConfigurationDictionary

    ''' <summary>
    ''' Built over Configurations and returned through IDocument.Configurations, so interface
    ''' consumers cannot add or remove entries.
    ''' </summary>
    Private _configurations As New ReadOnlyDictionary(Of String, IConfiguration)(Configurations)

    Protected ReadOnly Features As New FeatureDictionary

    ''' <summary>
    ''' The read-only wrapper over Features that IDocument.Features returns and that ParameterInfo
    ''' starts its walk from.
    ''' </summary>
    Private _features As New ReadOnlyDictionary(Of String, IFeature)(Features)

    Private _fullPath As String = String.Empty

    ''' <summary>
    ''' Set either by SetActiveConfiguration or on a read of ActiveConfiguration.
    ''' ActiveConfigurationName reads this field directly.
    ''' </summary>
    Private _activeConfiguration As IConfiguration

#End Region

#Region "Chonctructor"
    ''' <summary>
    ''' Stores the path both as the current path and as the original path. The parameter dictionary
    ''' is created last, with this document as its owner.
    ''' </summary>
    Protected Sub New(context As IDocumentContext, fullPath As String)
        _context = context
        _fullPath = fullPath
        _originalFullPath = fullPath
        _parameters = New ParameterDictionary(Me)

    End Sub
#End Region

#Region "IDocument Properties"
    ''' <summary>
    ''' On the first read, takes the current shared counter value and then increments the counter.
    ''' If two documents are read in turn they get 0 and 1, and later reads return the same number.
    ''' </summary>
    Public ReadOnly Property Id As Integer
        Get
            If Not _id.HasValue Then
                _id = _nextId
                _nextId += 1
            End If

            Return _id.Value
        End Get
    End Property

    Public ReadOnly Property Parameters As IParameterDictionary Implements IDocument.Parameters
        Get
            Return _parameters
        End Get
    End Property

    ''' <summary>
    ''' Entry point for code in the same assembly to publish a feed. It goes through the overridden
    ''' NotifyOnNext, so the context receives the feed as well.
    ''' </summary>
    Friend Sub SubmitFeed(ByVal feed As IDocumentFeed)
        NotifyOnNext(feed)
    End Sub

    ''' <summary>
    ''' When nothing is cached, the getter uses the attribute source if it reports its behavior is
    ''' available and otherwise falls back to the custom property source. The result is then kept
    ''' for later reads.
    ''' </summary>
    Public Property ConfigurationSpecificity As ConfigurationSpecificity Implements Interfaces.Cad.IDocument.ConfigurationSpecificity
        Get
            If Not _settingConfigurationSpecificityByMyself _
               And Not _configurationSpecificity.HasValue Then
                Dim reader As New AttributeBehaviorSource(Me)
                If reader.IsBehaviorAvailable Then
                    _configurationSpecificity = reader.ConfigurationSpecificity
                Else
                    Dim customPropertyReader As New CustomPropertyBehaviorSource(Me)
                    _configurationSpecificity = customPropertyReader.ConfigurationSpecificity
                End If
            End If

            Return _configurationSpecificity.Value
        End Get
        Set(ByVal value As ConfigurationSpecificity)
            ' Setting the value that is already cached writes nothing and raises no event. The
            ' OrElse matters: when nothing is cached, the comparison would otherwise give no
            ' usable result.
            If Not _configurationSpecificity.HasValue OrElse _configurationSpecificity <> value Then
                Try
                    _settingConfigurationSpecificityByMyself = True
                    ' The cache is updated before the writers run, so any read during the writes
                    ' already returns the new value.
                    _configurationSpecificity = value
                    Dim customPropertyWriter As New CustomPropertyBehaviorSource(Me)
                    customPropertyWriter.ConfigurationSpecificity = value
                    Dim writer As New AttributeBehaviorSource(Me)
                    ' The uncached getter prefers the attribute source whenever it is available.
                    ' Clearing it leaves the custom property value just written as the one that
                    ' source-based reads see.
                    If writer.IsBehaviorAvailable Then
                        writer.RemoveConfigurationSpecificity()
                    End If

                    OnConfigurationSpecificityChanged(EventArgs.Empty)
                Finally
                    ' The flag is cleared even when a writer throws, so later getter calls can
                    ' reach the sources again.
                    _settingConfigurationSpecificityByMyself = False
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raises the dedicated event first, then the general PropertyChanged notification under the
    ''' name "ConfigurationSpecificity".
    ''' </summary>
    Protected Overridable Sub OnConfigurationSpecificityChanged(ByVal e As EventArgs)
        RaiseEvent ConfigurationSpecificityChanged(Me, e)

        OnPropertyChanged(New PropertyChangedEventArgs("ConfigurationSpecificity"))
    End Sub

    ''' <summary>
    ''' Get a unique string for the combination of Document and Configuration
    ''' </summary> 
    Public ReadOnly Property ModelKey As String
        Get
            Return String.Concat(GetConfigurationString(), "@", Me.FileName)
        End Get
    End Property

    Private Function GetConfigurationString() As String
        Dim configString As String = String.Empty
        ' Reading ActiveConfiguration here may trigger its lazy lookup through
        ' GetActiveConfiguration.
        If Me.ActiveConfiguration IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.ActiveConfiguration.Name) Then
            configString = Me.ActiveConfiguration.Name

        End If

        Return configString
    End Function

    ''' <summary>
    ''' Subclasses override this to supply their own selection manager. The IDocument member below
    ''' always routes through this method.
    ''' </summary>
    Protected Overridable Function CreateSelectionManager(ByVal selectionFilter As SelectionType) As ISelectionManager
        Return New SelectionManager(selectionFilter)
    End Function

    Private Function CreateSelectionManagerIDocument(ByVal selectionFilter As SelectionType) As ISelectionManager Implements IDocument.CreateSelectionManager
        Return CreateSelectionManager(selectionFilter)
    End Function

    Public Overridable Sub OpenConnection(ByVal allowReadOnly As Boolean) Implements IDocument.OpenConnection

    End Sub

    ''' <summary>
    ''' By default no connection is ever reported open, and OpenConnection and CloseConnection do
    ''' nothing.
    ''' </summary>
    Public Overridable ReadOnly Property ConnectionIsOpen As Boolean Implements IDocument.ConnectionIsOpen
        Get
            Return False
        End Get
    End Property

    Public Overridable Sub CloseConnection() Implements IDocument.CloseConnection

    End Sub

    Public Overridable Sub Rebuild(ByVal buildSubAssemblies As Boolean) Implements IDocument.Rebuild
        Throw New NotImplementedException("Document.Rebuild")
    End Sub

    Public Overridable Sub SetSaveFlag() Implements IDocument.SetSaveFlag
        Throw New NotImplementedException("Document.SetSaveFlag")
    End Sub

    ''' <summary>
    ''' Walks the feature tree depth first, visiting each feature before its children, and collects
    ''' every feature at any depth whose Type equals the argument. Parents therefore appear in the
    ''' list ahead of their matching descendants, and an empty feature set gives an empty list.
    ''' </summary>
    Public Function GetFeaturesByType(ByVal type As FeatureType) As IEnumerable(Of IFeature) Implements IDocument.GetFeaturesByType
        Dim list As New List(Of IFeature)
        ' The lambda calls itself through the variable it is assigned to. The variable already
        ' holds the lambda by the time the first call runs.
        Dim addFunc As Action(Of IFeature) = Sub(f)
                                                 If f.Type = type Then
                                                     list.Add(f)
                                                 End If

                                                 For Each kvp In f.ChildFeatures.Values
                                                     addFunc(kvp)
                                                 Next
                                             End Sub

        For Each kvp In Features.Values
            addFunc(kvp)
        Next

        Return list
    End Function

    ''' <summary>
    ''' The path is read from right to left. "D1@Sketch1@Boss" looks up "Boss" among the top-level
    ''' features, then "Sketch1" among Boss's children, and finally asks Sketch1 for parameter "D1".
    ''' A single-segment path never enters the loop, so fi stays Nothing and the result is Nothing.
    ''' </summary>
    Public ReadOnly Property ParameterInfo(ByVal parameterPath As String) As IParameterInfo Implements IDocument.ParameterInfo
        Get
            If String.IsNullOrEmpty(parameterPath) Then
                Return Nothing
            End If

            If _features.Count = 0 Then
                Return Nothing
            End If

            ' Building a Stack from the split array pushes the segments in order, so the last
            ' segment ends up on top and is popped first.
            Dim parts = New Stack(Of String)(parameterPath.Split("@"c))
            Dim fi As IFeature = Nothing
            Dim currentFs As IDictionary(Of String, IFeature) = _features

            ' The loop stops with exactly one segment left, the parameter name, or earlier when a
            ' feature name is not found.
            While Not currentFs Is Nothing AndAlso parts.Count <> 1
                Dim name = parts.Pop

                ' TryGetValue sets fi to Nothing when the name is missing, which ends the walk
                ' through the else branch below.
                currentFs.TryGetValue(name, fi)
                If fi IsNot Nothing Then
                    currentFs = fi.ChildFeatures
                Else
                    currentFs = Nothing
                End If
            End While

            ' If the walk stopped early on a missing feature, this pops whatever segment is next.
            ' That does no harm, because fi is Nothing and the method returns Nothing.
            Dim myParamName As String = parts.Pop

            If fi Is Nothing Then
                Return Nothing
            Else
                Return fi.Parameters.Item(myParamName)
            End If
        End Get
    End Property
#End Region

#Region "Equals"
    ''' <summary>
    ''' Uses the same case-insensitive current-culture comparison as Equals, so two documents whose
    ''' paths differ only in case produce the same hash.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        If Not _hash.HasValue Then
            _hash = StringComparer.CurrentCultureIgnoreCase.GetHashCode(Me.FullPath)
        End If
        Return _hash.Value
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Any object implementing IDocument can be equal to this one, including a different
        ' implementation, as long as its FullPath matches ignoring case. Anything else, including
        ' Nothing, compares unequal.
        If Not obj Is Nothing AndAlso GetType(IDocument).IsAssignableFrom(obj.GetType) Then
            Return String.Equals(CType(obj, IDocument).FullPath, Me.FullPath, StringComparison.CurrentCultureIgnoreCase)
        Else
            Return False
        End If
    End Function
#End Region

#Region "Peropert Change"
    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)

        RaiseEvent PropertyChanged(Me, e)
    End Sub
#End Region

#Region "IDisposable"
    Public Event Disposed As EventHandler Implements IDocument.Disposed

    Protected Sub OnDisposed(ByVal e As EventArgs)
        RaiseEvent Disposed(Me, e)
    End Sub


    Public ReadOnly Property IsDisposed As Boolean Implements IDocument.IsDisposed
        Get
            Return Me._isDisposed
        End Get
    End Property

    ''' <summary>
    ''' The context type and file name are read before the collections are torn down, so they are
    ''' available for the trace line at the end.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Dim contextType = Context.ContextType
        Dim docFileName = FileName

        ' Configurations, features and parameters are disposed, and the Disposed event raised,
        ' only on the first call made with disposing True.
        If Not Me._isDisposed Then
            If disposing Then
                Configurations.Dispose()
                Features.Dispose()
                Me._parameters.Dispose()
                OnDisposed(EventArgs.Empty)
            End If
        End If

        ' Set on every call, including calls with disposing False, so a later call with disposing
        ' True no longer disposes the collections.
        _isDisposed = True
        Trace.TraceInformation(String.Format("{0} Document {1} was disposed.", contextType, docFileName), Me.GetType.Name)
    End Sub
#End Region

#Region "IDocument Methods"
    Public ReadOnly Property Context As IDocumentContext Implements Interfaces.Cad.IDocument.Context
        Get
            Return _context
        End Get
    End Property

    Public Overridable Function Activate() As Boolean Implements Interfaces.Cad.IDocument.Activate
        Return True
    End Function

    ''' <summary>
    ''' Reads the field, not the lazy ActiveConfiguration property. It returns an empty string until
    ''' ActiveConfiguration has been read with a non-null result or SetActiveConfiguration has run.
    ''' </summary>
    Public ReadOnly Property ActiveConfigurationName As String Implements Interfaces.Cad.IDocument.ActiveConfigurationName
        Get
            If _activeConfiguration Is Nothing Then
                Return String.Empty
            Else
                Return _activeConfiguration.Name
            End If
        End Get
    End Property


    Public Overridable Sub Open(Optional ByVal discardDocumentNotifications As Boolean = False) Implements Interfaces.Cad.IDocument.Open

    End Sub

    Public Overridable Sub Close() Implements Interfaces.Cad.IDocument.Close

    End Sub

    ''' <summary>
    ''' Calls Save only when asked and ignores its Boolean result. If Save throws, Close is not
    ''' reached.
    ''' </summary>
    Public Sub Close(ByVal saveChanges As Boolean)
        If saveChanges Then Save()
        Close()
    End Sub

    Public Event Closed As EventHandler(Of EventArgs) Implements Interfaces.Cad.IDocument.Closed

    Protected Overridable Sub OnClosed(ByVal e As EventArgs)
        RaiseEvent Closed(Me, e)
    End Sub

    Public Event Closing As EventHandler(Of EventArgs) Implements Interfaces.Cad.IDocument.Closing

    Protected Overridable Sub OnClosing(ByVal e As EventArgs)

        RaiseEvent Closing(Me, e)
    End Sub

    Private ReadOnly Property ConfigurationsObservable As IDictionary(Of String, IConfiguration) Implements Interfaces.Cad.IDocument.Configurations
        Get
            Return _configurations
        End Get
    End Property

    Public Event ContextChanged As EventHandler(Of ContextChangedEventArgs) Implements Interfaces.Cad.IDocument.ContextChanged

    Protected Overridable Sub OnContextChanged(ByVal e As ContextChangedEventArgs)
        RaiseEvent ContextChanged(Me, e)
    End Sub

    Private ReadOnly Property IDocument_Features As IDictionary(Of String, IFeature) Implements Interfaces.Cad.IDocument.Features
        Get
            Return _features
        End Get
    End Property

    ''' <summary>
    ''' Path.GetExtension keeps the leading dot, for example ".prt". It gives an empty string when
    ''' the path has no extension.
    ''' </summary>
    Public ReadOnly Property FileExtension As String Implements Interfaces.Cad.IDocument.FileExtension
        Get
            Return System.IO.Path.GetExtension(_fullPath)
        End Get
    End Property

    Public Overridable ReadOnly Property ActiveSheet As IFeature Implements Interfaces.Cad.IDocument.ActiveSheet
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property FileName As String Implements Interfaces.Cad.IDocument.FileName
        Get
            Return System.IO.Path.GetFileName(_fullPath)
        End Get
    End Property

    Public ReadOnly Property FullPath As String Implements Interfaces.Cad.IDocument.FullPath
        Get
            Return _fullPath
        End Get
    End Property

    Private _originalFullPath As String = String.Empty

    ''' <summary>
    ''' The path the document was created with; renames and SetFullPath leave it unchanged.
    ''' </summary>
    Public ReadOnly Property OriginalFullPath As String Implements Interfaces.Cad.IDocument.OriginalFullPath
        Get
            Return _originalFullPath
        End Get
    End Property

    ''' <summary>
    ''' Changes the current path and raises NameChanged along with PropertyChanged for FileName,
    ''' FileExtension and FullPath.
    ''' </summary>
    Protected Friend Sub SetFullPath(ByVal newFullPath As String)
        _fullPath = newFullPath
        OnNameChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Unlike SetFullPath, this only replaces the field and raises no notifications.
    ''' </summary>
    Protected Overridable Sub Rename(ByVal newFullPath As String)
        _fullPath = newFullPath
    End Sub

    ''' <summary>
    ''' Subclasses override this to report the configuration in effect. The base returns Nothing.
    ''' </summary>
    Public Overridable Function GetActiveConfiguration() As Interfaces.Cad.IConfiguration
        Return Nothing
    End Function


    Public Overridable Function GetReferencedDocuments() As String() Implements Interfaces.Cad.IDocument.GetReferencedDocuments
        Throw New NotImplementedException()
    End Function

    Public Overridable ReadOnly Property HasOwnWindow As Boolean Implements Interfaces.Cad.IDocument.HasOwnWindow
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsActive As Boolean Implements Interfaces.Cad.IDocument.IsActive
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsViewOnly As Boolean Implements Interfaces.Cad.IDocument.IsViewOnly
        Get
            Return False
        End Get
    End Property

    Public Event NameChanged As EventHandler(Of EventArgs) Implements Interfaces.Cad.IDocument.NameChanged

    ''' <summary>
    ''' One NameChanged event is followed by three PropertyChanged notifications, because FileName,
    ''' FileExtension and FullPath are all derived from the same path field.
    ''' </summary>
    Protected Overridable Sub OnNameChanged(ByVal e As EventArgs)
        RaiseEvent NameChanged(Me, e)

        OnPropertyChanged(New PropertyChangedEventArgs("FileName"))
        OnPropertyChanged(New PropertyChangedEventArgs("FileExtension"))
        OnPropertyChanged(New PropertyChangedEventArgs("FullPath"))
    End Sub


    Public Overridable Function ReplaceReferencedDocument(ByVal oldPath As String, ByVal newPath As String) As Boolean Implements Interfaces.Cad.IDocument.ReplaceReferencedDocument
        Throw New NotImplementedException("Document.ReplaceReferencedDocument")
    End Function

    Public Overridable Sub ReplaceVirtualComponentReferences(ByVal fileNames As System.Collections.Generic.Dictionary(Of String, String)) Implements Interfaces.Cad.IDocument.ReplaceVirtualComponentReferences

    End Sub

    ''' <summary>
    ''' Asks the context every time, so the result follows the current FullPath after a rename.
    ''' </summary>
    Public Overridable ReadOnly Property Type As Interfaces.Cad.DocumentType Implements Interfaces.Cad.IDocument.Type
        Get
            Return Context.GetDocumentType(FullPath)
        End Get
    End Property

    ''' <summary>
    ''' Resolves the path through ParameterInfo and passes Nothing as the configuration to the
    ''' parameter dictionary. An unresolvable path yields Nothing without touching the dictionary.
    ''' </summary>
    Default Public ReadOnly Property Parameter(parameterPath As String) As IParameter Implements IDocument.Parameter
        Get
            Dim param As IParameter = Nothing
            Dim info = Me.ParameterInfo(parameterPath)
            If info Is Nothing Then
                Return param
            End If

            param = Me.Parameters(info, Nothing)
            Return param
        End Get
    End Property


    ''' <summary>
    '''  Gibt zu einem ParameterPath und Configurationname einen IParameter zurück
    ''' </summary>
    ''' <param name="configurationName">Wenn Configurationname Nothing, leer oder "", so wird der Parameter aus der activeConfiguration zurückgeliefert</param>
    Default Public ReadOnly Property Parameter(parameterPath As String, configurationName As String) As IParameter Implements IDocument.Parameter
        Get
            ' An empty or null configuration name falls back to the single-argument indexer.
            If String.IsNullOrEmpty(configurationName) Then
                Return Me(parameterPath)
            End If

            Dim param As IParameter = Nothing
            Dim info = Me.ParameterInfo(parameterPath)
            If info Is Nothing Then
                Return param
            End If

            ' A configuration name that is not in the dictionary yields Nothing instead of an
            ' exception.
            If _configurations.ContainsKey(configurationName) Then
                param = Me.Parameters(info, _configurations(configurationName))
            End If
            Return param
        End Get
    End Property

    ''' <summary>
    ''' Asks GetActiveConfiguration only while the field is Nothing. A subclass that returns Nothing
    ''' therefore gets asked again on every read.
    ''' </summary>
    Public ReadOnly Property ActiveConfiguration As IConfiguration Implements IDocument.ActiveConfiguration
        Get
            If _activeConfiguration Is Nothing Then
                _activeConfiguration = Me.GetActiveConfiguration
            End If
            Return _activeConfiguration
        End Get

    End Property

    ''' <summary>
    ''' Lets subclasses replace the active configuration directly. It raises no notification.
    ''' </summary>
    Protected Sub SetActiveConfiguration(ByVal configuration As IConfiguration)
        _activeConfiguration = configuration
    End Sub

    Public Overridable Function Save() As Boolean Implements IDocument.Save
        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' The base ignores all three options and simply calls Save.
    ''' </summary>
    Public Overridable Function SaveWithOptions(ByVal silent As Boolean, ByVal saveReferenced As Boolean, ByVal avoidRebuild As Boolean) As Boolean
        Return Save()
    End Function

    Public Overridable Function SaveAs(fileName As String) As Boolean Implements IDocument.SaveAs
        Throw New NotImplementedException
    End Function

    Public Overridable Function SaveAsCopy(fileName As String) As IDocument Implements IDocument.SaveAsCopy
        Throw New NotImplementedException
    End Function

    Public Overridable Function Export(ByVal fileName As String _
                               , Optional ByVal activeSheetOnly As Boolean = False _
                               , Optional dxfVersion As DxfVersion? = Nothing _
                               , Optional ByVal useMapFile As Boolean = False _
                               , Optional ByVal mapFileName As String = Nothing _
                               , Optional ByVal scaleOutput1to1 As Boolean = False) As Boolean Implements IDocument.Export

        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Raises ContextChanged carrying the given document. Subscribers receive it in the event
    ''' arguments.
    ''' </summary>
    Public Sub EnforceContextChanged(ByVal newContextDocument As IDocument) Implements IDocument.EnforceContextChanged
        OnContextChanged(New ContextChangedEventArgs(newContextDocument))
    End Sub

    Public Overridable Function CreateNativeIdentifier(ByVal feature As IFeature) As String Implements IDocument.CreateNativeIdentifier

        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Top-level features are stored under their Name at the time of adding. ParameterInfo looks
    ''' them up by that key.
    ''' </summary>
    Protected Sub AddFeature(ByVal feature As Feature)
        Features.Add(feature.Name, feature)
    End Sub

    ''' <summary>
    ''' Child features go into the parent's ChildFeatures under the child's Name, which is the next
    ''' level searched by ParameterInfo and GetFeaturesByType.
    ''' </summary>
    Protected Sub AddFeature(ByVal parent As Feature, ByVal child As Feature)
        parent.ChildFeatures.Add(child.Name, child)
    End Sub

    ''' <summary>
    ''' Formats as "(contextType) fullPath", for example "(Local) C:\work\bracket.prt" when the
    ''' context type prints as Local.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("({0}) {1}", Context.ContextType, FullPath)
    End Function
#End Region

#Region "Feeds"
    ''' <summary>
    ''' Observers of this document are notified first, then the feed is forwarded to the context.
    ''' The context must be a DocumentContext, or DirectCast throws InvalidCastException.
    ''' </summary>
    Protected Overrides Sub NotifyOnNext(value As IDocumentFeed)
        MyBase.NotifyOnNext(value)

        DirectCast(Me.Context, DocumentContext).SubmitFeed(value)
    End Sub

    Public Overridable ReadOnly Property PropertyLinks As System.Collections.Generic.IEnumerable(Of IPropertyLink) Implements IDocument.PropertyLinks
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public Overridable ReadOnly Property HasUnsavedChanges As Boolean Implements IDocument.HasUnsavedChanges
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property PLMId As String Implements IDocument.PLMId
        Get
            Throw New NotImplementedException
        End Get
    End Property
#End Region

#Region "Internal method"
    ''' <summary>
    ''' Must run while c.Name still holds the old name, because that name is the key removed. When c
    ''' is not stored under its current name, nothing changes.
    ''' </summary>
    Friend Sub RenameConfiguration(ByVal c As Configuration, ByVal newName As String)
        If Configurations.ContainsKey(c.Name) Then
            Configurations.Remove(c.Name)
            Configurations.Add(newName, c)
        End If
    End Sub

    ''' <summary>
    ''' Same re-keying as RenameConfiguration, but it only covers top-level features. A child
    ''' feature renamed this way is not found under its old name here, so it is left unchanged.
    ''' </summary>
    Friend Sub RenameFeature(ByVal f As Feature, ByVal newName As String)
        If Features.ContainsKey(f.Name) Then
            Features.Remove(f.Name)
            Features.Add(newName, f)
        End If
    End Sub
#End Region

#Region "Abstract methods"
    ''' <summary>
    ''' Every concrete document must state whether it is sheet metal or a weldment, and must
    ''' implement Read, which takes a cancellation token and returns a document.
    ''' </summary>
    Public MustOverride ReadOnly Property IsSheetMetal As Boolean Implements IDocument.IsSheetMetal

    Public MustOverride ReadOnly Property IsWeldment As Boolean Implements IDocument.IsWeldment

    Public MustOverride Function Read(ByVal cancellationToken As CancellationToken) As IDocument Implements IDocument.Read

    Public Overridable Function ReplaceComponents(ByVal fileName As String, ByVal configurationName As String, ByVal replaceAllInstances As Boolean, ByVal reAttachMates As Boolean) As Boolean Implements IDocument.ReplaceComponents
        Throw New NotImplementedException
    End Function
#End Region

#Region "Overload Function Open"

    ''' <summary>
    ''' The view and selection members below do nothing unless a subclass overrides them.
    ''' </summary>
    Public Overridable Sub ShowDefaultView(orientation As DefaultView) Implements IDocument.ShowDefaultView

    End Sub

    Public Overridable Sub ShowNamedView(viewName As String) Implements IDocument.ShowNamedView

    End Sub

    Public Overridable Sub ZoomToFit() Implements IDocument.ZoomToFit

    End Sub

    Public Overridable Sub SelectById(selectionId As String, selectionTypeName As String) Implements IDocument.SelectById

    End Sub

    Public Overridable Function SetUserPreferenceBoolean(userPref As Integer, value As Boolean, opt As Integer) As Boolean Implements IDocument.SetUserPreferenceBoolean
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUserPreferenceBoolean(userPref As Integer, opt As Integer) As Boolean Implements IDocument.GetUserPreferenceBoolean
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUserPreferenceDouble(userPref As Integer, opt As Integer) As Double Implements IDocument.GetUserPreferenceDouble
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUserPreferenceInteger(userPref As Integer, opt As Integer) As Integer Implements IDocument.GetUserPreferenceInteger
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUserPreferenceString(userPref As Integer, opt As Integer) As String Implements IDocument.GetUserPreferenceString
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUserPreferenceTextFormat(userPref As Integer, opt As Integer) As TextFormat Implements IDocument.GetUserPreferenceTextFormat
        Throw New NotImplementedException
    End Function

    Public Overridable Function SetUserPreferenceDouble(userPref As Integer, value As Double, opt As Integer) As Boolean Implements IDocument.SetUserPreferenceDouble
        Throw New NotImplementedException
    End Function

    Public Overridable Function SetUserPreferenceInteger(userPref As Integer, value As Integer, opt As Integer) As Boolean Implements IDocument.SetUserPreferenceInteger
        Throw New NotImplementedException
    End Function


    Public Overridable Function SetUserPreferenceString(userPref As Integer, value As String, opt As Integer) As Boolean Implements IDocument.SetUserPreferenceString
        Throw New NotImplementedException
    End Function

    Public Overridable Function SetUserPreferenceTextFormat(userPref As Integer, value As TextFormat, opt As Integer) As Boolean Implements IDocument.SetUserPreferenceTextFormat
        Throw New NotImplementedException
    End Function

    Public Overridable Function ExportPdf(fileName As String, activeSheetOnly As Boolean, includeSheets As String, excludeSheets As String, excludeEmptySheets As Boolean) As Boolean Implements IDocument.ExportPdf
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUnitLinear() As LengthUnit Implements IDocument.GetUnitLinear
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUnitMassPropMass() As MassUnit Implements IDocument.GetUnitMassPropMass
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUnitMassPropMassLength() As LengthUnit Implements IDocument.GetUnitMassPropMassLength
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUnitMassPropMassVolume() As VolumeUnit Implements IDocument.GetUnitMassPropMassVolume
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetNamedViewNames() As IEnumerable(Of String) Implements IDocument.GetNamedViewNames
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetLayerNames() As IEnumerable(Of String) Implements IDocument.GetLayerNames
        Throw New NotImplementedException
    End Function


    Public Overridable Function CreateTableAnnotationEnumerator(annotationType As TableAnnotationType) As IEnumerator(Of ITableAnnotation) Implements IDocument.CreateTableAnnotationEnumerator
        Throw New NotImplementedException
    End Function

    Public Overridable Sub ResolveLightweightComponents() Implements IDocument.ResolveLightweightComponents
        Throw New NotImplementedException
    End Sub

    ''' <summary>
    ''' The base treats every document as not virtual.
    ''' </summary>
    Public Overridable Function GetIsVirtual() As Boolean Implements IDocument.GetIsVirtual
        Return False
    End Function

    Public Overridable Function DisableGraphicsUpdate() As Integer Implements IDocument.DisableGraphicsUpdate
        Throw New NotImplementedException
    End Function

    Public Overridable Function EnableGraphicsUpdate() As Integer Implements IDocument.EnableGraphicsUpdate
        Throw New NotImplementedException
    End Function


    Public Overridable Sub ActivateSheet(sheetName As String) Implements IDocument.ActivateSheet
        Throw New NotImplementedException
    End Sub


    Public Overridable Sub SetPageSetup(pageSettings As System.Drawing.Printing.PageSettings, scaleToFit As Boolean, drawingColor As DrawingColor) Implements IDocument.SetPageSetup
        Throw New NotImplementedException
    End Sub

    Public Overridable Sub PrintCurrentPage(printerSettings As System.Drawing.Printing.PrinterSettings) Implements IDocument.PrintCurrentPage
        Throw New NotImplementedException
    End Sub

    Public Overridable Function GetRerefencedDoucumentInfos() As IEnumerable(Of DocumentReferenceInfo) Implements IDocument.GetRerefencedDoucumentInfos
        Throw New NotImplementedException
    End Function


    Public Overridable Function GetMassProperties(configurationName As String) As IMassProperties Implements IDocument.GetMassProperties
        Throw New NotImplementedException
    End Function

    Public Overridable Function ReadRevisions() As IEnumerable(Of RevisionInfo) Implements IDocument.ReadRevisions
        Throw New NotImplementedException
    End Function

    Public Overridable Function SavePreviewBitmap(targetPath As String) As Boolean Implements IDocument.SavePreviewBitmap
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetPreviewBitmapBytes() As Byte() Implements IDocument.GetPreviewBitmapBytes
        Throw New NotImplementedException
    End Function

    Public Overridable Function SaveCutListItemAsTempFile(cutListItemName As String) As IO.FileInfo Implements IDocument.SaveCutListItemAsTempFile
        Throw New NotImplementedException
    End Function
    ''' <summary>
    ''' The base does nothing here. Subclasses override it to refresh their active configuration,
    ''' and may do so through SetActiveConfiguration.
    ''' </summary>
    Public Overridable Sub UpdateActiveConfiguration() Implements IDocument.UpdateActiveConfiguration

    End Sub

#End Region

    Public Overridable Sub UpgradeCustomProperties(upgradeAssemblyComponents As Boolean) Implements IDocument.UpgradeCustomProperties
        Throw New NotImplementedException
    End Sub


End Class
