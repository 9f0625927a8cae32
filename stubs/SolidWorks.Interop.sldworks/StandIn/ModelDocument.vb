' Stands in for the document objects behind SolidWorks.Interop.sldworks.ModelDoc2 (PartDoc, AssemblyDoc,
' DrawingDoc). A document is a file on disk: the stand-in reads what it wrote there (an XML file of
' properties, configurations, features, components and sheets) and writes it back on save; it reads the
' configurations and components of the Document Manager stand-in's form too (the same native file for both). Any
' other file opens as an empty document with one configuration.
Imports System.IO
Imports System.Xml.Linq

Namespace SolidWorks.Interop.sldworks

    Friend MustInherit Class ModelDocument
        Inherits StandIn.DocumentEventSource
        Implements ModelDoc2

        Friend ReadOnly App As SldWorks
        Friend ReadOnly DocumentType As Integer
        Private _pathName As String = String.Empty
        Private _dirty As Boolean
        Friend OpenedReadOnly As Boolean
        Friend ReadOnly FileProperties As PropertyStore
        Friend ReadOnly Configurations As New List(Of ConfigurationItem)
        Friend ActiveConfig As ConfigurationItem
        Friend ReadOnly Summary As New Dictionary(Of Integer, String)
        Friend ReadOnly Preferences As New PreferenceStore()
        Friend ReadOnly Features As New List(Of FeatureItem)
        Friend ReadOnly Dimensions As New Dictionary(Of String, DimensionItem)(StringComparer.OrdinalIgnoreCase)
        Friend EquationCount As Integer
        Friend ReadOnly Selection As SelectionManagerItem
        Private ReadOnly _extension As ExtensionItem
        Private ReadOnly _pageSetup As New PageSetupItem()
        Private ReadOnly _modelViewManager As New ModelViewManagerItem()
        Private ReadOnly _modelView As New ModelViewItem()
        Private ReadOnly _featureManager As FeatureManagerItem

        Protected Sub New(app As SldWorks, type As Integer)
            Me.App = app
            DocumentType = type
            FileProperties = New PropertyStore(Me)
            Selection = New SelectionManagerItem(Me)
            _extension = New ExtensionItem(Me)
            _featureManager = New FeatureManagerItem(Me)
            AddConfiguration("Default")
        End Sub

        Friend Shared Function Create(app As SldWorks, type As Integer) As ModelDocument
            Select Case type
                Case 1 : Return New PartDocument(app)
                Case 2 : Return New AssemblyDocument(app)
                Case 3 : Return New DrawingDocument(app)
            End Select
            Return Nothing
        End Function

        Friend Shared Function TypeFromPath(fileName As String) As Integer
            Select Case Path.GetExtension(If(fileName, String.Empty)).ToLowerInvariant()
                Case ".sldprt", ".prtdot" : Return 1
                Case ".sldasm", ".asmdot" : Return 2
                Case ".slddrw", ".drwdot" : Return 3
            End Select
            Return 0
        End Function

        Friend Function AddConfiguration(name As String) As ConfigurationItem
            Dim configuration As New ConfigurationItem(Me, name)
            Configurations.Add(configuration)
            If ActiveConfig Is Nothing Then ActiveConfig = configuration
            Return configuration
        End Function

        Friend Function FindConfiguration(name As String) As ConfigurationItem
            If String.IsNullOrEmpty(name) Then Return ActiveConfig
            Return Configurations.FirstOrDefault(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Sub MarkDirty()
            _dirty = True
        End Sub

        Friend Overridable Function MassPropertyValues(configurationName As String) As Object
            Return Nothing
        End Function

        Friend Overridable Function ReplaceReference(oldPath As String, newPath As String) As Boolean
            Return False
        End Function

        Friend Sub OnClosed()
            RaiseDestroyNotify2(0)
            RaiseDestroyNotify()
        End Sub

        Friend Sub RaiseSavePost(saveType As Integer, fileName As String)
            RaiseFileSavePostNotify(saveType, fileName)
        End Sub

        Friend Sub RaiseSelectionChanged(cleared As Boolean)
            If cleared Then RaiseClearSelectionsNotify() Else RaiseNewSelectionNotify()
        End Sub

#Region "File"
        Friend Sub ReadFile(fileName As String)
            _pathName = fileName
            Dim root As XElement = Nothing
            Try
                root = XDocument.Load(fileName).Root
            Catch ex As Exception
                ' A file of neither stand-in's form opens as an empty document.
            End Try
            If root Is Nothing OrElse (root.Name.LocalName <> "StandInDocument" AndAlso root.Name.LocalName <> "SwDMDocument") Then Return
            Configurations.Clear()
            ActiveConfig = Nothing
            For Each e In root.Elements("Configuration")
                Dim configuration = AddConfiguration(CStr(e.Attribute("name")))
                configuration.ReadXml(e)
                If CStr(e.Attribute("active")) = "true" OrElse configuration.Name = CStr(root.Attribute("activeConfiguration")) Then ActiveConfig = configuration
            Next
            If Configurations.Count = 0 Then AddConfiguration("Default")
            If ActiveConfig Is Nothing Then ActiveConfig = Configurations(0)
            FileProperties.ReadXml(root)
            For Each e In root.Elements("Summary")
                Summary(CInt(e.Attribute("field"))) = CStr(e.Attribute("value"))
            Next
            Preferences.ReadXml(root)
            For Each e In root.Elements("Feature")
                Features.Add(FeatureItem.FromXml(Me, Nothing, e))
            Next
            For Each e In root.Elements("Dimension")
                Dimensions(CStr(e.Attribute("name"))) = New DimensionItem(Me, CStr(e.Attribute("name")), CDbl(e.Attribute("value")))
            Next
            EquationCount = root.Elements("Equation").Count()
            ReadContent(root)
            _dirty = False
        End Sub

        Protected Overridable Sub ReadContent(root As XElement)
        End Sub

        Protected Overridable Sub WriteContent(root As XElement)
        End Sub

        Friend Sub WriteFile(fileName As String)
            Dim root As New XElement("StandInDocument", New XAttribute("type", DocumentType))
            For Each c In Configurations
                Dim e = c.ToXml()
                If c Is ActiveConfig Then e.SetAttributeValue("active", "true")
                root.Add(e)
            Next
            FileProperties.WriteXml(root)
            For Each pair In Summary
                root.Add(New XElement("Summary", New XAttribute("field", pair.Key), New XAttribute("value", pair.Value)))
            Next
            Preferences.WriteXml(root)
            For Each f In Features
                root.Add(f.ToXml())
            Next
            For Each d In Dimensions.Values
                root.Add(New XElement("Dimension", New XAttribute("name", d.Name), New XAttribute("value", d.SystemValue)))
            Next
            For i = 1 To EquationCount
                root.Add(New XElement("Equation"))
            Next
            WriteContent(root)
            Dim folder = Path.GetDirectoryName(Path.GetFullPath(fileName))
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            root.Save(fileName)
        End Sub

        Private Function IsNativeExtension(fileName As String) As Boolean
            Return TypeFromPath(fileName) = DocumentType
        End Function

        ''' <summary>Saves under another name: a native name becomes the document's path unless a copy is asked for (swSaveAsOptions_Copy).</summary>
        Friend Function SaveTo(fileName As String, options As Integer, ByRef errors As Integer) As Boolean
            errors = 0
            If String.IsNullOrEmpty(fileName) Then
                errors = 4
                Return False
            End If
            Try
                WriteFile(fileName)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                errors = 1
                Return False
            End Try
            If IsNativeExtension(fileName) AndAlso (options And 2) = 0 Then
                _pathName = Path.GetFullPath(fileName)
                _dirty = False
                OpenedReadOnly = False
            End If
            RaiseSavePost(If((options And 2) <> 0, 3, 2), fileName)
            Return True
        End Function
#End Region

#Region "IModelDoc2"
        Public ReadOnly Property ActiveView As Object Implements IModelDoc2.ActiveView
            Get
                Return If(Visible, _modelView, Nothing)
            End Get
        End Property

        Public Sub ClearSelection() Implements IModelDoc2.ClearSelection
            Selection.Clear()
        End Sub

        Public Sub ClearSelection2(All As Boolean) Implements IModelDoc2.ClearSelection2
            Selection.Clear()
        End Sub

        Public ReadOnly Property ConfigurationManager As ConfigurationManager Implements IModelDoc2.ConfigurationManager
            Get
                Return New ConfigurationManagerItem(Me)
            End Get
        End Property

        Public Property CustomInfo2(Configuration As String, FieldName As String) As String Implements IModelDoc2.CustomInfo2
            Get
                Return PropertiesOf(Configuration).GetValue(FieldName)
            End Get
            Set(value As String)
                PropertiesOf(Configuration).Add3(FieldName, 30, value, 2)
            End Set
        End Property

        Friend Function PropertiesOf(configurationName As String) As PropertyStore
            If String.IsNullOrEmpty(configurationName) Then Return FileProperties
            Dim configuration = FindConfiguration(configurationName)
            Return If(configuration Is Nothing, Nothing, configuration.Properties)
        End Function

        Public Function DeleteConfiguration2(ConfigurationName As String) As Boolean Implements IModelDoc2.DeleteConfiguration2
            Dim configuration = FindConfiguration(ConfigurationName)
            If configuration Is Nothing OrElse configuration Is ActiveConfig Then Return False
            Configurations.Remove(configuration)
            MarkDirty()
            Return True
        End Function

        Public Function DeleteSelection(Confirmation As Boolean) As Boolean Implements IModelDoc2.DeleteSelection
            Return _extension.DeleteSelection2(0)
        End Function

        Friend Overridable Function DeleteSelected() As Boolean
            Dim deleted = False
            For Each feature In Selection.Objects.OfType(Of FeatureItem)().ToList()
                deleted = feature.Remove() Or deleted
            Next
            If deleted Then
                Selection.Clear()
                MarkDirty()
            End If
            Return deleted
        End Function

        Public Function EditRebuild3() As Boolean Implements IModelDoc2.EditRebuild3
            Return True
        End Function

        Public Function EditSuppress2() As Boolean Implements IModelDoc2.EditSuppress2
            Return SetSelectedSuppression(True)
        End Function

        Public Function EditUnsuppress2() As Boolean Implements IModelDoc2.EditUnsuppress2
            Return SetSelectedSuppression(False)
        End Function

        Friend Overridable Function SetSelectedSuppression(suppress As Boolean) As Boolean
            Dim features = Selection.Objects.OfType(Of FeatureItem)().ToList()
            For Each f In features
                f.SetSuppressed(ActiveConfig.Name, suppress)
            Next
            Return features.Count > 0
        End Function

        Public ReadOnly Property Extension As ModelDocExtension Implements IModelDoc2.Extension
            Get
                Return _extension
            End Get
        End Property

        Public ReadOnly Property FeatureManager As FeatureManager Implements IModelDoc2.FeatureManager
            Get
                Return _featureManager
            End Get
        End Property

        Public Function FirstFeature() As Object Implements IModelDoc2.FirstFeature
            Return Features.FirstOrDefault()
        End Function

        Public Function ForceRebuild3(TopOnly As Boolean) As Boolean Implements IModelDoc2.ForceRebuild3
            Return True
        End Function

        Public Function GetActiveConfiguration() As Object Implements IModelDoc2.GetActiveConfiguration
            Return ActiveConfig
        End Function

        Public Overridable Function GetBendState() As Integer Implements IModelDoc2.GetBendState
            Return 0
        End Function

        Public Function GetConfigurationByName(Name As String) As Object Implements IModelDoc2.GetConfigurationByName
            If String.IsNullOrEmpty(Name) Then Return Nothing
            Return FindConfiguration(Name)
        End Function

        Public Function GetConfigurationNames() As Object Implements IModelDoc2.GetConfigurationNames
            Return Configurations.Select(Function(c) c.Name).ToArray()
        End Function

        Public Function GetEquationMgr() As EquationMgr Implements IModelDoc2.GetEquationMgr
            Return New EquationMgrItem(Me)
        End Function

        Public Overridable Function GetFirstAnnotation2() As Object Implements IModelDoc2.GetFirstAnnotation2
            Return Nothing
        End Function

        Public Function GetFirstModelView() As Object Implements IModelDoc2.GetFirstModelView
            Return If(Visible, _modelView, Nothing)
        End Function

        Public Function GetModelViewNames() As Object Implements IModelDoc2.GetModelViewNames
            Return New String() {"*Front", "*Back", "*Left", "*Right", "*Top", "*Bottom", "*Isometric", "*Trimetric", "*Dimetric"}
        End Function

        Public Function GetNext() As Object Implements IModelDoc2.GetNext
            Dim documents = TryCast(App.GetDocuments(), Object())
            If documents Is Nothing Then Return Nothing
            Dim index = Array.IndexOf(documents, Me)
            Return If(index >= 0 AndAlso index + 1 < documents.Length, documents(index + 1), Nothing)
        End Function

        Public Function GetPathName() As String Implements IModelDoc2.GetPathName
            Return _pathName
        End Function

        Public Function GetSaveFlag() As Boolean Implements IModelDoc2.GetSaveFlag
            Return _dirty
        End Function

        Public Function GetTitle() As String Implements IModelDoc2.GetTitle
            Return Path.GetFileName(_pathName)
        End Function

        Public Shadows Function [GetType]() As Integer Implements IModelDoc2.GetType
            Return DocumentType
        End Function

        Public Function GetUserPreferenceIntegerValue(UserPreferenceValue As Integer) As Integer Implements IModelDoc2.GetUserPreferenceIntegerValue
            Return Preferences.GetInteger(UserPreferenceValue)
        End Function

        Public Function SetUserPreferenceIntegerValue(UserPreferenceValue As Integer, Value As Integer) As Boolean Implements IModelDoc2.SetUserPreferenceIntegerValue
            Preferences.SetInteger(UserPreferenceValue, Value)
            MarkDirty()
            Return True
        End Function

        Public Function GetUserPreferenceToggle(UserPreferenceValue As Integer) As Boolean Implements IModelDoc2.GetUserPreferenceToggle
            Return Preferences.GetToggle(UserPreferenceValue)
        End Function

        Public Sub SetUserPreferenceToggle(UserPreferenceValue As Integer, OnFlag As Boolean) Implements IModelDoc2.SetUserPreferenceToggle
            Preferences.SetToggle(UserPreferenceValue, OnFlag)
            MarkDirty()
        End Sub

        Public Function GetUserPreferenceDoubleValue(UserPreferenceValue As Integer) As Double Implements IModelDoc2.GetUserPreferenceDoubleValue
            Return Preferences.GetDouble(UserPreferenceValue)
        End Function

        Public Function SetUserPreferenceDoubleValue(UserPreferenceValue As Integer, Value As Double) As Boolean Implements IModelDoc2.SetUserPreferenceDoubleValue
            Preferences.SetDouble(UserPreferenceValue, Value)
            MarkDirty()
            Return True
        End Function

        Public Function GetUserPreferenceStringValue(UserPreferenceValue As Integer) As String Implements IModelDoc2.GetUserPreferenceStringValue
            Return Preferences.GetString(PreferenceStore.StringKind, UserPreferenceValue)
        End Function

        Public Function SetUserPreferenceStringValue(UserPreferenceValue As Integer, Value As String) As Boolean Implements IModelDoc2.SetUserPreferenceStringValue
            Preferences.SetString(PreferenceStore.StringKind, UserPreferenceValue, Value)
            MarkDirty()
            Return True
        End Function

        Public Sub GraphicsRedraw2() Implements IModelDoc2.GraphicsRedraw2
        End Sub

        Public Function IsOpenedReadOnly() As Boolean Implements IModelDoc2.IsOpenedReadOnly
            Return OpenedReadOnly
        End Function

        Public Function IsOpenedViewOnly() As Boolean Implements IModelDoc2.IsOpenedViewOnly
            Return False
        End Function

        Public Property MaterialPropertyValues As Object Implements IModelDoc2.MaterialPropertyValues
            Get
                Return ActiveConfig.MaterialValues
            End Get
            Set(value As Object)
                ActiveConfig.MaterialValues = value
                MarkDirty()
            End Set
        End Property

        Public ReadOnly Property ModelViewManager As ModelViewManager Implements IModelDoc2.ModelViewManager
            Get
                Return _modelViewManager
            End Get
        End Property

        Public ReadOnly Property PageSetup As Object Implements IModelDoc2.PageSetup
            Get
                Return _pageSetup
            End Get
        End Property

        Public Function Parameter(Name As String) As Object Implements IModelDoc2.Parameter
            Dim dimension As DimensionItem = Nothing
            Dimensions.TryGetValue(Name, dimension)
            Return dimension
        End Function

        Public Function ReloadOrReplace([ReadOnly] As Boolean, ReplaceFileName As String, DiscardChanges As Boolean) As Integer Implements IModelDoc2.ReloadOrReplace
            If Not File.Exists(ReplaceFileName) Then Return 1
            If GetSaveFlag() AndAlso Not DiscardChanges Then Return 2
            Configurations.Clear()
            ActiveConfig = Nothing
            Features.Clear()
            Summary.Clear()
            Dimensions.Clear()
            FileProperties.Clear()
            AddConfiguration("Default")
            ClearContent()
            ReadFile(ReplaceFileName)
            OpenedReadOnly = [ReadOnly]
            Return 0
        End Function

        Protected Overridable Sub ClearContent()
        End Sub

        ''' <summary>Writes the document to its file: errors 1 for a failed write, 2 for a read-only document, 4 for a document without a file name.</summary>
        Public Function Save3(Options As Integer, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean Implements IModelDoc2.Save3
            Warnings = 0
            Errors = 0
            If String.IsNullOrEmpty(_pathName) Then
                Errors = 4
                Return False
            End If
            If OpenedReadOnly Then
                Errors = 2
                Return False
            End If
            Try
                WriteFile(_pathName)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Errors = 1
                Return False
            End Try
            _dirty = False
            RaiseSavePost(1, _pathName)
            Return True
        End Function

        Public Function SaveAs4(Name As String, Version As Integer, Options As Integer, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean Implements IModelDoc2.SaveAs4
            Warnings = 0
            Return SaveTo(Name, Options, Errors)
        End Function

        ''' <summary>The older SaveAs: 0 when saved.</summary>
        Public Function SaveAs(NewName As String) As Integer
            Dim errors As Integer
            SaveTo(NewName, 0, errors)
            Return errors
        End Function

        Public ReadOnly Property SelectionManager As Object Implements IModelDoc2.SelectionManager
            Get
                Return Selection
            End Get
        End Property

        Public Sub SetSaveFlag() Implements IModelDoc2.SetSaveFlag
            _dirty = True
        End Sub

        Public Function ShowConfiguration2(ConfigurationName As String) As Boolean Implements IModelDoc2.ShowConfiguration2
            Dim configuration = FindConfiguration(ConfigurationName)
            If configuration Is Nothing OrElse String.IsNullOrEmpty(ConfigurationName) Then Return False
            ActiveConfig = configuration
            Return True
        End Function

        Public Sub ShowNamedView2(VName As String, ViewId As Integer) Implements IModelDoc2.ShowNamedView2
            _modelView.CurrentView = If(String.IsNullOrEmpty(VName), ViewId.ToString(), VName)
        End Sub

        Public Property SummaryInfo(FieldId As Integer) As String Implements IModelDoc2.SummaryInfo
            Get
                Dim value As String = Nothing
                Summary.TryGetValue(FieldId, value)
                Return If(value, String.Empty)
            End Get
            Set(value As String)
                Summary(FieldId) = value
                MarkDirty()
            End Set
        End Property

        Public Sub ViewZoomin() Implements IModelDoc2.ViewZoomin
        End Sub

        Public Sub ViewZoomtofit2() Implements IModelDoc2.ViewZoomtofit2
        End Sub

        Public Property Visible As Boolean Implements IModelDoc2.Visible
#End Region

    End Class

End Namespace
