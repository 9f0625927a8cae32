' Gives scripts access to the host: services and data are fetched by string key from the
' ResourceContainer's Resources (such as "SelectedItemProxy", "DataSources", "NumberGenerators",
' "ActiveDocumentService" and "Documents") and returned as plain values or small wrappers.
' Parameter access goes through two ParameterWrapper subclasses: SelectedItemWrapper reads and
' writes the selected item's proxy parameters, and DocumentWrapper works on a Cad document that
' the script assigns, optionally for one configuration. Each wrapper exposes collections whose
' indexer adds a default feature suffix and returns a SelectedItemParameterWrapper. That object
' resolves its id to a parameter path through the profile's ParameterDefinitions XML and calls
' back into its parent's GetValue or SetValue. ControlWrapper lets scripts show or collapse named
' UI elements.
Imports System.Data.SqlClient
Imports SolbeLia.Scripting
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Cad.Proxies
Imports SolbeLia.Cad
Imports SolbeLia.Data
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">
Public Class ScriptApi
#Region "Fields"
    ''' <summary>
    ''' The single source of every service and data object used below; the wrappers reach it through
    ''' their Api property.
    ''' </summary>
    Private _resourceContainer As ResourceContainer
    Private _document As DocumentWrapper

    Private _selectedItem As SelectedItemWrapper

#End Region

    Public Sub New(ByVal resources As ResourceContainer)
        _resourceContainer = resources
        ' Both wrappers receive this instance so they can reach the resource container. They are
        ' created once here and reused for the lifetime of the API object.
        _selectedItem = New SelectedItemWrapper(Me)
        _document = New DocumentWrapper(Me)
    End Sub

#Region "Properties"

    Friend ReadOnly Property ResourceContainer() As ResourceContainer
        Get
            Return _resourceContainer
        End Get
    End Property

    Public ReadOnly Property Document() As DocumentWrapper
        Get
            Return _document
        End Get
    End Property

    Public ReadOnly Property SelectedItem() As SelectedItemWrapper
        Get
            Return _selectedItem
        End Get
    End Property

    ''' <summary>
    ''' Used for compatibility with previous versions.
    ''' </summary>
    Default Public Property Properties(ByVal propertyName As String) As String
        Get
            ' Delegates to SelectedItem.Parameters, so a bare name gains the CustomProperties
            ' suffix. For example, api("Material") reads the parameter with id
            ' "Material@CustomProperties" from the selected item.
            Return CStr(SelectedItem.Parameters(propertyName).Value)
        End Get
        Set(ByVal value As String)
            ' Goes through the Value setter, which stores the string both as the evaluated value
            ' and as the expression.
            SelectedItem.Parameters(propertyName).Value = value
        End Set
    End Property

    Public ReadOnly Property IsConfigurationSpecificSelected() As Boolean
        Get
            Return GetIsConfigurationSpecificBehavior()
        End Get
    End Property

    Public ReadOnly Property SelectedConfigurations() As String()
        Get
            Return GetSelectedConfigurationNames()
        End Get
    End Property

    Public ReadOnly Property Selections() As ObveVikApi.Selection()
        Get
            Dim s As SelectedItemProxy = ResourceContainer.Resources("SelectedItemProxy")
            ' The proxy's selections are copied into an array, and each one is wrapped in a new
            ' Selection that holds this API. A fresh array is built on every read of the property.
            Dim ss As SolbeLia.Interfaces.ISelection() = s.Selections.ToArray

            Dim list As New List(Of ObveVikApi.Selection)
            For Each s1 As SolbeLia.Interfaces.ISelection In ss
                list.Add(New ObveVikApi.Selection(Me, s1))
            Next

            Return list.ToArray
        End Get
    End Property

    Public ReadOnly Property SelectionCount() As Integer
        Get
            ' Each read of Selections rebuilds the array, so this property builds it twice and
            ' returns the length of the second build.
            If Me.Selections Is Nothing Then
                Return 0
            Else
                Return Me.Selections.Length
            End If
        End Get
    End Property

#End Region

#Region "Api"

    Public Sub ReloadActiveDocument()
        ' Returns silently when the container, the service key, or a service of the expected type
        ' is missing; TryCast turns a wrong type into Nothing instead of throwing.
        If ResourceContainer Is Nothing Then Exit Sub
        If Not ResourceContainer.Resources.Contains("ActiveDocumentService") Then
            Exit Sub
        End If
        Dim s As Interfaces.IActiveDocumentService = TryCast(ResourceContainer.Resources("ActiveDocumentService"), Interfaces.IActiveDocumentService)
        If s IsNot Nothing Then
            s.ForceActiveDocumentChanged()
        End If
    End Sub

    ''' <summary>
    ''' Gets the path to the folder where the active profile resides. 
    ''' E.g: C:\ProjectFolder\
    ''' </summary>
    ''' <value>File path as <see cref="String"/></value>
    Public ReadOnly Property ProfileFolder() As String
        Get
            ' Path.GetDirectoryName removes the file name from the profile's full path; for
            ' example, C:\ProjectFolder\Profile.xml gives C:\ProjectFolder. A missing container or
            ' profile gives an empty string.
            If ResourceContainer Is Nothing Then Return String.Empty
            If Not ResourceContainer.Profile Is Nothing Then
                Return System.IO.Path.GetDirectoryName(ResourceContainer.Profile.FullPath)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public Function Controls(ByVal controlId As String) As ControlWrapper
        Dim control As Object
        Dim wrapper As ControlWrapper = Nothing
        ' UserInterface must be a WPF Control, otherwise CType throws InvalidCastException.
        ' FindName searches the name scope of that control.
        With CType(_resourceContainer.UserInterface, System.Windows.Controls.Control)
            control = .FindName(controlId)
        End With
        ' Only objects derived from UIElement are wrapped; an unknown name, or a named object that
        ' is not a UIElement, returns Nothing.
        If control IsNot Nothing AndAlso GetType(System.Windows.UIElement).IsAssignableFrom(control.GetType) Then
            wrapper = New ControlWrapper(control)
        End If
        Return wrapper
    End Function

    Public Function GetConnectionString(ByVal dataSourceRef As String) As String
        Dim connString As String = String.Empty
        ' Returns an empty string when the container, the DataSources resource, or the named entry
        ' is missing, or when the entry is not a database data source.
        If ResourceContainer Is Nothing Then Return connString
        If Not ResourceContainer.Resources.Contains("DataSources") Then Return connString
        Dim param As Data.DataSource.Parameter = Nothing
        Dim dsd As Data.DataSource.DataSourceDictionary = TryCast(ResourceContainer.Resources("DataSources"), SolbeLia.Data.DataSource.DataSourceDictionary)
        If dsd IsNot Nothing AndAlso dsd.ContainsKey(dataSourceRef) Then
            Dim dsrc As Data.DataSource.DataSource = dsd(dataSourceRef)
            If TypeOf dsrc Is Data.DataSource.DataBaseDataSource Then
                connString = CType(dsrc, Data.DataSource.DataBaseDataSource).ConnectionString
            End If
        End If
        Return connString
    End Function

    ''' <summary>
    ''' Uses whichever generator key the dictionary enumerates first, so the result depends on
    ''' dictionary order. It returns an empty string when there is no NumberGenerators resource or
    ''' when that resource is empty.
    ''' </summary>
    Public Function GetNextNumber() As String
        Dim result As String = String.Empty
        If _resourceContainer.Resources.Contains("NumberGenerators") Then
            Dim ngd As NumberGenerator.NumberGeneratorDictionary = CType(_resourceContainer.Resources("NumberGenerators"), NumberGenerator.NumberGeneratorDictionary)
            If ngd.Keys.Count > 0 Then
                Dim ng As NumberGenerator.NumberGeneratorBase = ngd(ngd.Keys.First)
                result = ng.GetNextNumber
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' A missing NumberGenerators resource gives an empty string, but an unknown generator id
    ''' throws ScriptInvocationException that includes the id.
    ''' </summary>
    Public Function GetNextNumber(ByVal generatorId As String) As String
        Dim result As String = String.Empty
        If _resourceContainer.Resources.Contains("NumberGenerators") Then
            Dim ngd As NumberGenerator.NumberGeneratorDictionary = CType(_resourceContainer.Resources("NumberGenerators"), NumberGenerator.NumberGeneratorDictionary)
            If ngd.ContainsKey(generatorId) Then
                Dim ng As NumberGenerator.NumberGeneratorBase = ngd(generatorId)
                result = ng.GetNextNumber
            Else
                Throw New ScriptInvocationException("Could not find number generator by id: " & generatorId)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Alias that gives scripts a distinct name for the overload that takes an id.
    ''' </summary>
    Public Function GetNextNumberBy(ByVal generatorId As String) As String
        Return GetNextNumber(generatorId)
    End Function

    ''' <summary>
    ''' Formats the current local time with the current culture's general format, unlike
    ''' ScriptBase.Date, which returns a fixed day.month.year string.
    ''' </summary>
    Public Function [Date]() As String
        Return Now.ToString
    End Function


#End Region

#Region "Database"

    ''' <summary>
    ''' An unknown parameter reference is ignored. Unlike GetConnectionString, this uses CType, so a
    ''' DataSources resource of another type throws instead of being skipped.
    ''' </summary>
    Public Sub SetQueryParameterValue(ByVal queryParameterRef As String, ByVal value As String)
        If ResourceContainer Is Nothing Then Exit Sub
        If Not ResourceContainer.Resources.Contains("DataSources") Then Exit Sub
        Dim param As Data.DataSource.Parameter = Nothing
        Dim dsd As Data.DataSource.DataSourceDictionary = CType(ResourceContainer.Resources("DataSources"), SolbeLia.Data.DataSource.DataSourceDictionary)
        param = dsd.GetQueryParameter(queryParameterRef)
        If param IsNot Nothing Then
            param.Value = value
        End If
    End Sub

    Public Function GetQueryParameterValue(ByVal queryParameterRef As String) As String
        ' Returns Nothing when there is no container, but String.Empty when the resource or the
        ' parameter is missing, so callers must handle both.
        If ResourceContainer Is Nothing Then Return Nothing
        Dim value As String = String.Empty
        If ResourceContainer.Resources.Contains("DataSources") Then
            Dim param As Data.DataSource.Parameter = Nothing
            Dim dsd As Data.DataSource.DataSourceDictionary = CType(ResourceContainer.Resources("DataSources"), SolbeLia.Data.DataSource.DataSourceDictionary)
            param = dsd.GetQueryParameter(queryParameterRef)
            If param IsNot Nothing Then
                value = CType(param.Value, String)
            End If
        End If
        Return value
    End Function

    ''' <summary>
    ''' The LinkDefinitionRef match ignores case. The first matching link that has a selected type
    ''' wins; matching links with no selected type are skipped and the search goes on. With no
    ''' match, the result is an empty string.
    ''' </summary>
    Public Function GetSelectedParameterLinkTypeId(ByVal parameterLinkId As String) As String
        If ResourceContainer Is Nothing Then Return Nothing
        Dim value As String = String.Empty
        If ResourceContainer.Resources.Contains("ParameterLinkAdapter") Then
            Dim adapter As Interfaces.IParameterLinkAdapter = CType(ResourceContainer.Resources("ParameterLinkAdapter"), Interfaces.IParameterLinkAdapter)
            For Each link As Interfaces.ParameterLink In adapter.ParameterLinks.ToArray
                If link.LinkDefinitionRef.Equals(parameterLinkId, StringComparison.InvariantCultureIgnoreCase) Then
                    If link.SelectedType IsNot Nothing Then
                        Return link.SelectedType.Id
                    End If
                End If
            Next
        End If
        Return value
    End Function

    Public Sub UpdateQuery(ByVal queryId As String)
        If ResourceContainer Is Nothing Then Exit Sub
        If Not ResourceContainer.Resources.Contains("DataSources") Then Exit Sub
        Dim q As Data.DataSource.Query = Nothing
        Dim dsd As Data.DataSource.DataSourceDictionary = CType(ResourceContainer.Resources("DataSources"), SolbeLia.Data.DataSource.DataSourceDictionary)
        ' An unknown query id does nothing; otherwise the table named by the query's TableRef is
        ' looked up in its data source's DataSet.
        q = dsd.GetQuery(queryId)
        If q IsNot Nothing Then
            ' The typed range variable casts every table in the DataSet to
            ' SolbeLia.Data.DataTable and throws on any other table type. Only the table whose
            ' Id equals the query's TableRef is refilled. If none matches, nothing happens.
            Dim dta As IEnumerable(Of SolbeLia.Data.DataTable) = From dt As SolbeLia.Data.DataTable In CType(CType(q.DataSource, SolbeLia.Data.DataSource.DataSource).DataSet, System.Data.DataSet).Tables
                                                                         Where dt.Id = q.TableRef
                                                                         Select dt
            ' Count enumerates the LINQ query once and First enumerates it again; only the first
            ' matching table is refilled.
            If dta.Count > 0 Then
                q.FillTable(dta.First(), True)
            End If
        End If
    End Sub

    Public Sub UpdateFileSystemDataSource(ByVal dataSourceName As String)
        If ResourceContainer Is Nothing Then Exit Sub
        If Not ResourceContainer.Resources.Contains("DataSources") Then Exit Sub
        Dim q As Data.DataSource.Query = Nothing
        Dim dsd As Data.DataSource.DataSourceDictionary = CType(ResourceContainer.Resources("DataSources"), SolbeLia.Data.DataSource.DataSourceDictionary)
        ' The whole lookup and refresh of the named file-system source is left to the data source
        ' dictionary.
        dsd.UpdateFileSystemDataSource(dataSourceName)
    End Sub

#End Region

#Region "Methods"

    Friend Function GetIsConfigurationSpecificBehavior() As Boolean
        Dim activedocument As Cad.Document = GetActiveDocument()
        ' True only when an active document can be resolved and its Behavior is
        ' SpecificConfiguration; any missing service or document gives False.
        If activedocument IsNot Nothing AndAlso activedocument.Behavior = SolbeLia.Interfaces.ConfigurationBehavior.SpecificConfiguration Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function GetSelectedConfigurationNames() As String()
        Dim s As SelectedItemProxy = ResourceContainer.Resources("SelectedItemProxy")
        ' The proxy's configurations are copied to an array, and the names of the selected ones
        ' are collected in proxy order. With no selected configuration, the result is an empty
        ' array, not Nothing.
        Dim cc As ConfigurationProxy() = s.Configurations.ToArray

        Dim list As New List(Of String)
        For Each c As ConfigurationProxy In cc
            If c.IsSelected Then
                list.Add(c.Name)
            End If
        Next
        Return list.ToArray
    End Function

    Private Function GetActiveDocument() As Cad.Document
        If ResourceContainer Is Nothing Then Return Nothing
        Dim activedocument As Cad.Document = Nothing
        ' Needs both the ActiveDocumentService and the Documents resources; the service supplies
        ' the active document's name, which is then used as the key into the document collection.
        If ResourceContainer.Resources.Contains("ActiveDocumentService") Then
            Dim s As Interfaces.IActiveDocumentService = CType(ResourceContainer.Resources("ActiveDocumentService"), Interfaces.IActiveDocumentService)
            If ResourceContainer.Resources.Contains("Documents") Then
                Dim dc As Cad.DocumentCollection = CType(ResourceContainer.Resources("Documents"), Cad.DocumentCollection)
                activedocument = dc(s.ActiveDocumentName)
            End If
        End If
        Return activedocument
    End Function

#End Region

End Class

#Region "Classes"

''' <summary>
''' Base for the parameter-accessing wrappers. The base GetValue returns ParameterValue.Empty and
''' SetValue does nothing, so the real reading and writing lives in the subclasses.
''' </summary>
Public Class ParameterWrapper
    Private _api As ScriptApi
    Private _parameters As SelectedItemParameterWrapperCollection
    Private _summaryInfo As SelectedItemParameterWrapperCollection

    Friend Sub New(ByVal api As ScriptApi)
        _api = api
        ' These two strings become the feature suffix added to bare names, so Parameters("X")
        ' targets "X@CustomProperties" and SummaryInfo("X") targets "X@SummaryInfo".
        _parameters = New SelectedItemParameterWrapperCollection(Me, "CustomProperties")
        _summaryInfo = New SelectedItemParameterWrapperCollection(Me, "SummaryInfo")
    End Sub

    Friend ReadOnly Property Api() As ScriptApi
        Get
            Return _api
        End Get
    End Property

    Public ReadOnly Property Parameters() As SelectedItemParameterWrapperCollection
        Get
            Return _parameters
        End Get
    End Property

    Public ReadOnly Property SummaryInfo() As SelectedItemParameterWrapperCollection
        Get
            Return _summaryInfo
        End Get
    End Property

    Friend Overridable Function GetValue(ByVal parameter As SelectedItemParameterWrapper) As Interfaces.Cad.ParameterValue
        Return Interfaces.Cad.ParameterValue.Empty
    End Function

    Friend Overridable Sub SetValue(ByVal parameter As SelectedItemParameterWrapper, ByVal value As Interfaces.Cad.ParameterValue)

    End Sub

End Class

Public Class DocumentWrapper
    Inherits ParameterWrapper

    ''' <summary>
    ''' Stays Nothing until a script assigns it; until then reads return ParameterValue.Empty and
    ''' writes are dropped.
    ''' </summary>
    Private _actualDocument As Cad.Document
    ''' <summary>
    ''' When Nothing, parameters are read and written at document level; otherwise the overloads
    ''' that take this configuration are used.
    ''' </summary>
    Private _referencedConfiguration As Cad.Configuration

    Friend Sub New(ByVal api As ScriptApi)
        MyBase.New(api)
    End Sub

    Public Property ActualDocument() As Cad.Document
        Get
            Return _actualDocument
        End Get
        Set(ByVal value As Cad.Document)
            _actualDocument = value
        End Set
    End Property

    Public Property ReferencedConfiguration() As Cad.Configuration
        Get
            Return _referencedConfiguration
        End Get
        Set(ByVal value As Cad.Configuration)
            _referencedConfiguration = value
        End Set
    End Property

    Friend Overrides Function GetValue(ByVal parameter As SelectedItemParameterWrapper) As SolbeLia.Interfaces.Cad.ParameterValue
        Dim v As Interfaces.Cad.ParameterValue = Interfaces.Cad.ParameterValue.Empty
        If ActualDocument IsNot Nothing Then
            If ReferencedConfiguration Is Nothing Then
                v = ActualDocument.Parameter(parameter.ParameterPath).Value
            Else
                v = ActualDocument.Parameter(parameter.ParameterPath, ReferencedConfiguration).Value
            End If
        End If
        Return v
    End Function

    ''' <summary>
    ''' Writes the whole ParameterValue, expression and evaluated value together, to the chosen
    ''' document or configuration parameter.
    ''' </summary>
    Friend Overrides Sub SetValue(ByVal parameter As SelectedItemParameterWrapper, ByVal value As SolbeLia.Interfaces.Cad.ParameterValue)
        If ActualDocument IsNot Nothing Then
            If ReferencedConfiguration Is Nothing Then
                ActualDocument.Parameter(parameter.ParameterPath).Value = value
            Else
                ActualDocument.Parameter(parameter.ParameterPath, ReferencedConfiguration).Value = value
            End If
        End If
    End Sub

End Class

Public Class SelectedItemWrapper
    Inherits ParameterWrapper

    Friend Sub New(ByVal api As ScriptApi)
        MyBase.New(api)
    End Sub

    ''' <summary>
    ''' Returns Nothing when nothing is selected, which makes GetValue return Empty and SetValue do
    ''' nothing. The lookup uses the resolved ParameterPath, not the raw id.
    ''' </summary>
    Private Function GetParameter(ByVal parameter As SelectedItemParameterWrapper) As Proxies.ParameterProxy
        Dim s As SelectedItemProxy = Api.ResourceContainer.Resources("SelectedItemProxy")
        If s.HasSelections Then
            Return s.Parameters(parameter.ParameterPath)
        Else
            Return Nothing
        End If
    End Function

    Friend Overrides Function GetValue(ByVal parameter As SelectedItemParameterWrapper) As SolbeLia.Interfaces.Cad.ParameterValue
        Dim v As Interfaces.Cad.ParameterValue = Interfaces.Cad.ParameterValue.Empty
        Dim p As Proxies.ParameterProxy = GetParameter(parameter)
        If p IsNot Nothing Then
            ' The proxy keeps the value and the expression as separate members, so both are copied
            ' into the Empty template.
            v.EvaluatedValue = p.Value
            v.Expression = p.Expression
        End If
        Return v
    End Function

    Friend Overrides Sub SetValue(ByVal parameter As SelectedItemParameterWrapper, ByVal value As SolbeLia.Interfaces.Cad.ParameterValue)
        Dim p As Proxies.ParameterProxy = GetParameter(parameter)
        If p IsNot Nothing Then
            ' Both fields are written. A write that came from the Expression setter therefore also
            ' writes the EvaluatedValue that ParameterValue.Empty carries.
            p.Value = value.EvaluatedValue
            p.Expression = value.Expression
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty array, when there is no selection. Otherwise it lists the
    ''' selected configurations of the item that owns the parameter.
    ''' </summary>
    Friend Function GetSelectedConfigurationNames(ByVal parameter As SelectedItemParameterWrapper) As String()
        Dim p As Proxies.ParameterProxy = GetParameter(parameter)
        If p Is Nothing Then Return Nothing
        Dim list As New List(Of String)
        For Each configuration As ConfigurationProxy In p.SelectedItem.Configurations
            If configuration.IsSelected Then
                list.Add(configuration.Name)
            End If
        Next
        Return list.ToArray()
    End Function

    Public ReadOnly Property SelectionType() As String
        Get
            Dim itm As SelectedItemProxy = Api.ResourceContainer.Resources("SelectedItemProxy")
            ' Not binds tighter than And, so the SelectedConfiguration and DimensionType flags are
            ' cleared before matching. A part selected with the configuration flag set still gives
            ' "Part", while any other combination of flags falls through to "Undefined".
            Select Case CInt(itm.SelectionType) And Not SelectionTypes.SelectedConfiguration And Not SelectionTypes.DimensionType
                Case SelectionTypes.Part
                    Return "Part"
                Case SelectionTypes.Assembly
                    Return "Assembly"
                Case SelectionTypes.DocumentHandle
                    Return "Drawing"
                Case SelectionTypes.CutListItem
                    Return "CutListItem"
                Case Else
                    Return "Undefined"
            End Select
        End Get
    End Property

End Class

''' <summary>
''' Holds no items. Every indexer call builds a new parameter wrapper that points back at the
''' parent, so nothing is cached between reads.
''' </summary>
Public Class SelectedItemParameterWrapperCollection

    Private _defaultFeatureName As String
    Private _parent As ParameterWrapper

    Friend Sub New(ByVal parent As ParameterWrapper, ByVal defaultFeaturename As String)
        _parent = parent
        _defaultFeatureName = defaultFeaturename
    End Sub

    Friend ReadOnly Property Parent() As ParameterWrapper
        Get
            Return _parent
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal parameterPath As String) As SelectedItemParameterWrapper
        Get
            ' The Queue is used only for its count. One piece means the path has no "@", so the
            ' default feature is added: "Weight" becomes "Weight@CustomProperties", and
            ' "Weight@Body" stays unchanged.
            Dim q As New Queue(Of String)(parameterPath.Split("@"c))
            If q.Count = 1 Then
                parameterPath = parameterPath & "@" & _defaultFeatureName
            End If
            Return New SelectedItemParameterWrapper(_parent, parameterPath)
        End Get
    End Property

End Class

Public Class SelectedItemParameterWrapper

    Private _parameterPath As String
    Private _parent As ParameterWrapper

    Friend Sub New(ByVal parent As ParameterWrapper, ByVal parameterPath As String)
        _parent = parent
        _parameterPath = parameterPath
    End Sub

    Public ReadOnly Property ParameterPath() As String
        Get
            ' Runs on every access. It searches the direct pd:ParameterDefinition children of the
            ' profile's definitions for an Id equal to the stored path, case-sensitively, and
            ' returns that element's ParameterPath attribute; otherwise the stored path is
            ' returned. For example, the id "Mass@CustomProperties" maps to whatever ParameterPath
            ' its definition declares.
            Dim el As IEnumerable(Of Xml.Linq.XElement) = From ele As Xml.Linq.XElement In CType(_parent.Api.ResourceContainer.Profile.ParameterDefinitions, Xml.Linq.XElement).<pd:ParameterDefinition>
                                                           Where ele.@Id.Equals(_parameterPath)
                                                           Select ele


            If el.Count > 0 Then
                Return el.First().@ParameterPath
            Else
                Return _parameterPath
            End If

        End Get
    End Property

    Public Property Value() As Object
        Get
            ' The property is typed Object, but CStr means the getter always hands scripts a
            ' string.
            Return CStr(_parent.GetValue(Me).EvaluatedValue)
        End Get
        Set(ByVal value As Object)
            ' The raw value becomes the evaluated value and its string form becomes the
            ' expression; for example, setting 5 stores 5 and the expression "5".
            Dim v As Interfaces.Cad.ParameterValue = Interfaces.Cad.ParameterValue.Empty
            v.EvaluatedValue = value
            v.Expression = CStr(value)
            _parent.SetValue(Me, v)
        End Set
    End Property

    Public Property Expression() As String
        Get
            Return _parent.GetValue(Me).Expression
        End Get
        Set(ByVal value As String)
            ' Only the expression is set; every other field keeps the ParameterValue.Empty default
            ' before the parent writes it.
            Dim v As SolbeLia.Interfaces.Cad.ParameterValue = SolbeLia.Interfaces.Cad.ParameterValue.Empty
            v.Expression = value
            _parent.SetValue(Me, v)
        End Set
    End Property

    Public ReadOnly Property SelectedConfigurations() As String()
        Get
            ' The parent must be a SelectedItemWrapper; for a parameter reached through Document,
            ' CType throws InvalidCastException.
            Return CType(_parent, SelectedItemWrapper).GetSelectedConfigurationNames(Me)
        End Get
    End Property
End Class

Public Class ControlWrapper
    Private _element As System.Windows.UIElement

    Friend Sub New(ByVal control As System.Windows.UIElement)
        _element = control
    End Sub
    Public Property IsVisible() As Boolean
        Get
            ' UIElement.IsVisible is also False when an ancestor is hidden or the element is not
            ' rendered, so setting True does not guarantee that the getter then returns True.
            Return _element.IsVisible
        End Get
        Set(ByVal value As Boolean)
            If value Then
                _element.Visibility = System.Windows.Visibility.Visible
            Else
                ' Collapsed removes the element from layout entirely, so the surrounding elements
                ' reflow into its space, unlike Hidden.
                _element.Visibility = System.Windows.Visibility.Collapsed
            End If
        End Set
    End Property


End Class

#End Region
