Imports System.Threading
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Settings
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Wpf

Imports <xmlns:dm="http://www.solbelia.com/Schemas/Cad/DocumentManager.1.2.0.xsd">

''' <summary>
''' Base class of the component processors.
''' </summary>
''' <remarks>
''' This class traverses and processes components in the component hierarchy tree according
''' to certain options. Derived classes overide the virtual methods
''' <see cref="PreProcessComponent">PreProcessComponent</see> and/or
''' <see cref="PostProcessComponent">PostProcessComponent</see>, which do the actual component
''' processing. These methods are <b>only</b> executed if corresponding
''' <see cref="ShouldPreProcessComponent">ShouldPreProcessComponent</see> or
''' <see cref="ShouldPostProcessComponent">ShouldPostProcessComponent</see> methods return true.
''' <para>
''' In the same way, <see cref="ShouldProcessChildComponents">ShouldProcessChildComponents</see> method
''' defines if the processor should traverse child components.
''' </para>
''' </remarks>
Public Class ComponentProcessor
    Inherits DependencyObject

#Region "Dependency Properties"

    ''' <summary>
    ''' Status defaults to Idle until traversal first touches the component.
    ''' </summary>
    Public Shared ReadOnly StatusProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("Status", GetType(ComponentProcessorStatus), GetType(ComponentProcessor), _
        New FrameworkPropertyMetadata(ComponentProcessorStatus.Idle))

    ''' <summary>
    ''' Returns a <see cref="ComponentProcessorStatus">ComponentProcessorStatus</see> of a particular
    ''' <see cref="Component">Component</see>.
    ''' </summary>
    ''' <param name="element">The <see cref="Component">Component</see> to read value of.</param>
    ''' <returns>The <see cref="ComponentProcessorStatus">ComponentProcessorStatus</see> of the specified
    '''  <see cref="Component">Component</see></returns>
    Public Shared Function GetStatus(ByVal element As DependencyObject) As ComponentProcessorStatus
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CType(element.GetValue(StatusProperty), ComponentProcessorStatus)
    End Function

    ''' <summary>
    ''' Sets a <see cref="ComponentProcessorStatus">ComponentProcessorStatus</see> of a particular
    ''' <see cref="Component">Component</see>.
    ''' </summary>
    ''' <param name="element">The <see cref="Component">Component</see> to set value.</param>
    ''' <param name="value">The <see cref="ComponentProcessorStatus">ComponentProcessorStatus</see> to set.</param>
    Public Shared Sub SetStatus(ByVal element As DependencyObject, ByVal value As ComponentProcessorStatus)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(StatusProperty, value)
    End Sub


    Public Shared ReadOnly IsCheckedProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("IsChecked", GetType(Boolean), GetType(ComponentProcessor), _
        New FrameworkPropertyMetadata(AddressOf IsCheckedChangedCallback))

    ''' <summary>
    ''' Gets a value, indicating if a <see cref="Component">Component</see> is check for processing.
    ''' </summary>
    ''' <param name="element">The <see cref="Component">Component</see> to get value of.</param>
    ''' <returns>True if the component is checked for processing.</returns>
    Public Shared Function GetIsChecked(ByVal element As ThreadSafeDependencyObject) As Boolean
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CBool(element.GetValue(IsCheckedProperty))
    End Function

    ''' <summary>
    ''' Sets a value, indicating if a <see cref="Component">Component</see> is check for processing.
    ''' </summary>
    ''' <param name="element">The <see cref="Component">Component</see> to set value.</param>
    ''' <param name="value">Indicating if the component should be processed.</param>
    Public Shared Sub SetIsChecked(ByVal element As ThreadSafeDependencyObject, ByVal value As Boolean)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(IsCheckedProperty, value)
    End Sub

    ''' <summary>
    ''' The sender must be a Component.ComponentData, or the cast throws. The change is
    ''' forwarded to the owning Component as a PropertyChanged notification named "IsChecked".
    ''' </summary>
    Private Shared Sub IsCheckedChangedCallback(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim e2 As New PropertyChangedEventArgs(IsCheckedProperty.Name)
        DirectCast(d, Component.ComponentData).Component.AttachedPropertyChanged(e2)
    End Sub


    Public Shared ReadOnly IsLibraryComponentProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("IsLibraryComponent", GetType(Boolean), GetType(ComponentProcessor), _
        New FrameworkPropertyMetadata(AddressOf IsLibraryComponentChangedCallback))

    ''' <summary>
    ''' Gets a value, indicating if a <see cref="Component">Component</see> is a library component.
    ''' </summary>
    ''' <param name="element">The <see cref="Component">Component</see> to get value of.</param>
    ''' <returns>True if the component is a library component.</returns>
    Public Shared Function GetIsLibraryComponent(ByVal element As ThreadSafeDependencyObject) As Boolean
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CBool(element.GetValue(IsLibraryComponentProperty))
    End Function

    ''' <summary>
    ''' Sets a value, indicating if a <see cref="Component">Component</see> is a library component.
    ''' </summary>
    ''' <param name="element">The <see cref="Component">Component</see> to set value.</param>
    ''' <param name="value">Indicating if the component is a library component.</param>
    Public Shared Sub SetIsLibraryComponent(ByVal element As ThreadSafeDependencyObject, ByVal value As Boolean)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(IsLibraryComponentProperty, value)
    End Sub

    ''' <summary>
    ''' Same forwarding as for IsChecked, under the name "IsLibraryComponent"; the sender must
    ''' be a Component.ComponentData.
    ''' </summary>
    Private Shared Sub IsLibraryComponentChangedCallback(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim e2 As New PropertyChangedEventArgs(IsLibraryComponentProperty.Name)
        DirectCast(d, Component.ComponentData).Component.AttachedPropertyChanged(e2)
    End Sub

    ''' <summary>
    ''' The default is an empty string, so an untouched component reads as having no message
    ''' rather than Nothing.
    ''' </summary>
    Public Shared ReadOnly MessageProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("Message", GetType(String), GetType(ComponentProcessor), _
        New FrameworkPropertyMetadata(String.Empty))

    ''' <summary>
    ''' Gets a message string relating to a <see cref="Component">Component</see> during processing.
    ''' </summary>
    ''' <param name="element">The <see cref="Component">Component</see> to get message for.</param>
    ''' <returns>The message relating to the <see cref="Component">Component</see>.</returns>
    Public Shared Function GetMessage(ByVal element As DependencyObject) As String
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CStr(element.GetValue(MessageProperty))
    End Function

    ''' <summary>
    ''' Sets a message string relating to a <see cref="Component">Component</see> during processing.
    ''' </summary>
    ''' <param name="element">The <see cref="Component">Component</see> to set message for.</param>
    ''' <param name="value">The message to set.</param>
    Public Shared Sub SetMessage(ByVal element As DependencyObject, ByVal value As String)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(MessageProperty, value)
    End Sub

    ''' <summary>
    ''' The default is Succesful, so a component that no processor has touched reads as
    ''' successful.
    ''' </summary>
    Public Shared ReadOnly ResultProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("Result", GetType(ComponentProcessorResult), GetType(ComponentProcessor), _
        New FrameworkPropertyMetadata(ComponentProcessorResult.Succesful))

    ''' <summary>
    ''' Gets a <see cref="ComponentProcessorResult">ComponentProcessorResult</see> of the particular
    ''' <see cref="Component">Component</see>.
    ''' </summary>
    ''' <param name="element">The <see cref="Component">Component</see> to read value of.</param>
    ''' <returns>The <see cref="ComponentProcessorResult">ComponentProcessorResult</see> of the specified
    '''  <see cref="Component">Component</see></returns>
    Public Shared Function GetResult(ByVal element As DependencyObject) As ComponentProcessorResult
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CType(element.GetValue(ResultProperty), ComponentProcessorResult)
    End Function

    ''' <summary>
    ''' Sets a <see cref="ComponentProcessorResult">ComponentProcessorResult</see> of a particular
    ''' <see cref="Component">Component</see>.
    ''' </summary>
    ''' <param name="element">The <see cref="Component">Component</see> to set value.</param>
    ''' <param name="value">The <see cref="ComponentProcessorResult">ComponentProcessorResult</see> to set.</param>
    Public Shared Sub SetResult(ByVal element As DependencyObject, ByVal value As ComponentProcessorResult)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(ResultProperty, value)
    End Sub

#End Region

#Region "Constructors"

    Private _source As XElement
    Private _preProcessors As ComponentProcessorCollection
    Private _postProcessors As ComponentProcessorCollection
    Private _settings As SettingResource
    Private _resourceContainer As IResourceContainer
    Private _rootComponent As Component

    'Create Processor Definition
    Protected Sub New(ByVal t As Type)
        ' A definition built from the type has no SettingResource child, so the other
        ' constructor falls back to InitializeDefaultSettings.
        Me.New(CreateDefinition(t))
    End Sub

    'Create Processor Component
    Public Sub New(ByVal source As XElement)
        ' Settings live in a different namespace from the dm: processor definition elements.
        Dim n As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Settings.1.1.0.xsd")
        Dim elementName As XName = n.GetName("SettingResource")

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        _source = source

        ' Only the first SettingResource child is used; any further ones are ignored.
        If source.Elements(elementName).Count > 0 Then
            _settings = New SettingResource(source.Elements(elementName)(0))
        Else
            _settings = New SettingResource()
            ' InitializeDefaultSettings is overridable and is called from this constructor.
            ' Derived overrides therefore run before the derived constructor body and field
            ' initializers.
            InitializeDefaultSettings()
        End If
    End Sub

#End Region

#Region "Public Properties"

    Friend ReadOnly Property Source() As XElement
        Get
            Return _source
        End Get
    End Property

    ''' <summary>
    ''' This may be Nothing; Initialize and ToXml both treat Nothing as no pre-processors.
    ''' </summary>
    Public Property PreProcessors() As ComponentProcessorCollection
        Get
            Return _preProcessors
        End Get

        Set(ByVal value As ComponentProcessorCollection)
            _preProcessors = value
        End Set
    End Property

    Public Property PostProcessors() As ComponentProcessorCollection
        Get
            Return _postProcessors
        End Get

        Set(ByVal value As ComponentProcessorCollection)
            _postProcessors = value
        End Set
    End Property

    Public ReadOnly Property Settings() As SettingResource
        Get
            Return _settings
        End Get
    End Property

    Public ReadOnly Property ResourceContainer() As IResourceContainer
        Get
            Return _resourceContainer
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the top component, the <see cref="ComponentProcessor">ComponentProcessor</see>
    ''' will traverse.
    ''' </summary>
    ''' <value>The <see cref="Component">Component</see> to traverse from.</value>
    ''' <remarks>
    ''' Note: In most cases, this will be the root component.
    ''' </remarks>
    Public Property RootComponent() As Component
        Get
            Return _rootComponent
        End Get

        Set(ByVal value As Component)
            _rootComponent = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when the Name attribute is absent.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return _source.@Name
        End Get
    End Property

    Public Property ToolTip() As String
        Get
            Return _source.@ToolTip
        End Get
        Set(value As String)
            ' Assigning Nothing removes the ToolTip attribute from the source element.
            _source.@ToolTip = value
        End Set
    End Property


    Public ReadOnly Property ClassName() As String
        Get
            Return _source.@ClassName
        End Get
    End Property

    Public Property Description() As String
        Get
            Return _source.@Description
        End Get

        Set(ByVal value As String)
            ' Assigning Nothing removes the Description attribute from the source element.
            _source.@Description = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' IsRunning, CanRun and Abort all consult this thread. While it is Nothing or not alive,
    ''' the processor counts as idle.
    ''' </summary>
    Private WithEvents _thread As Thread

    Public Overridable Function CreateUserInterface() As UIElement
        Return New UserControl()
    End Function

    Public Overridable Function CreateIcon() As UIElement
        Return Nothing
    End Function

    ''' <summary>
    ''' ToXml writes the full type name as ClassName, whereas CreateDefinition writes the short
    ''' name. Id is always "TempId". Empty PreProcessors and PostProcessors elements are always
    ''' emitted, and nested processors are serialised recursively.
    ''' </summary>
    Public Overridable Function ToXml() As XElement
        Dim componentProcessorDefinition As XElement = <dm:ComponentProcessorDefinition Id="TempId"/>

        ' Only the assembly file name is stored, without its directory.
        componentProcessorDefinition.@AssemblyLocation = System.IO.Path.GetFileName(Me.GetType.Assembly.Location)
        componentProcessorDefinition.@ClassName = Me.GetType.FullName
        componentProcessorDefinition.@Name = Me.GetType.Name

        Dim preProcessorsDefinition As XElement = <dm:PreProcessors/>

        If PreProcessors IsNot Nothing Then
            For Each preProcessor As ComponentProcessor In PreProcessors
                preProcessorsDefinition.Add(preProcessor.ToXml)
            Next
        End If

        componentProcessorDefinition.Add(preProcessorsDefinition)

        Dim postProcessorDefinition As XElement = <dm:PostProcessors/>

        If PostProcessors IsNot Nothing Then
            For Each postProcessor As ComponentProcessor In PostProcessors
                postProcessorDefinition.Add(postProcessor.ToXml)
            Next
        End If

        componentProcessorDefinition.Add(postProcessorDefinition)

        If Settings IsNot Nothing Then
            componentProcessorDefinition.Add(Settings.ToXml())
        End If

        Return componentProcessorDefinition
    End Function

    ''' <summary>
    ''' A live thread blocks running regardless of InternalCanRun.
    ''' </summary>
    Public Overridable Function CanRun() As Boolean
        If _thread IsNot Nothing AndAlso _thread.IsAlive Then
            Return False
        End If

        If InternalCanRun() Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Overridable Function InternalCanRun() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Execute and Start behave identically: both replace the container and root, then run the
    ''' whole traversal synchronously on the calling thread.
    ''' </summary>
    Public Sub Execute(ByVal resourceContainer As IResourceContainer, ByVal rootComponent As Component)
        If IsRunning Then
            Throw New InvalidOperationException("The processor is already running")
        End If

        _resourceContainer = resourceContainer
        _rootComponent = rootComponent

        DoStart()
    End Sub

    Public Sub Start(ByVal resourceContainer As IResourceContainer, ByVal rootComponent As Component)
        If IsRunning Then
            Throw New InvalidOperationException("The processor is already running")
        End If

        _resourceContainer = resourceContainer
        _rootComponent = rootComponent

        DoStart()
    End Sub

    ''' <summary>
    ''' Terminate and Terminated run in Finally, so post-processors start and listeners are
    ''' notified even after a failure or abort. If Terminate itself throws, that exception
    ''' replaces the original one and Terminated is not raised.
    ''' </summary>
    Private Sub DoStart()
        Try
            Initialize()
            TraverseComponent(RootComponent)
        Catch ex As ThreadAbortException
            Logging.LogVerbose("Processing component was aborted")
        Catch ex As Exception
            Throw
        Finally
            Terminate()
            OnTerminated(EventArgs.Empty)
        End Try
    End Sub

    Public ReadOnly Property IsRunning() As Boolean
        Get
            If _thread Is Nothing OrElse _
               Not _thread.IsAlive Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' This does nothing when not running. _thread is cleared afterwards so IsRunning reports
    ''' False straight away.
    ''' </summary>
    Public Sub Abort()
        If _thread Is Nothing OrElse _
           Not _thread.IsAlive Then
            Return
        End If

        _thread.Abort()

        _thread = Nothing
    End Sub

    ''' <summary>
    ''' Order per component: pre-process, Started, children depth-first, post-process, Finished.
    ''' For root A with child B: A pre, A Started, B pre, B Started, B post, B Finished, A post,
    ''' A Finished.
    ''' </summary>
    Private Sub TraverseComponent(ByVal component As Component)
        If ShouldPreProcessComponent(component) Then
            PreProcessComponent(component)
        End If

        SetComponentStatus(component, ComponentProcessorStatus.Started)

        If ShouldProcessChildComponents(component) Then
            ' ToArray takes a snapshot, so processors that add or remove children do not break
            ' the enumeration.
            For Each child As Component In component.ChildComponents.ToArray
                TraverseComponent(child)
            Next
        End If

        If ShouldPostProcessComponent(component) Then
            PostProcessComponent(component)
        End If

        SetComponentStatus(component, ComponentProcessorStatus.Finished)
    End Sub

    Private Sub SetComponentStatus(ByVal component As Component, ByVal status As ComponentProcessorStatus)
        ' Values are written on this processor's dispatcher thread. Invoke blocks the caller
        ' until that thread runs the call, so the dispatcher must be pumping messages.
        If Dispatcher.Thread IsNot Thread.CurrentThread Then
            Dispatcher.Invoke(New Action(Of Component, ComponentProcessorStatus)(AddressOf SetComponentStatus), component, status)
        Else
            ' component.Data is a ComponentData, a ThreadSafeDependencyObject.
            component.Data.SetValue(StatusProperty, status)
        End If
    End Sub

    Protected Sub SetComponentMessage(ByVal component As Component, ByVal message As String)
        If Dispatcher.Thread IsNot Thread.CurrentThread Then
            Dispatcher.Invoke(New Action(Of Component, String)(AddressOf SetComponentMessage), component, message)
        Else
            component.Data.SetValue(MessageProperty, message)
        End If
    End Sub

    Protected Sub SetComponentResult(ByVal component As Component, ByVal result As ComponentProcessorResult)
        If Dispatcher.Thread IsNot Thread.CurrentThread Then
            Dispatcher.Invoke(New Action(Of Component, ComponentProcessorResult)(AddressOf SetComponentResult), component, result)
        Else
            component.Data.SetValue(ResultProperty, result)
        End If
    End Sub

    ''' <summary>
    ''' Called only from the constructor, and only when the source has no SettingResource
    ''' element.
    ''' </summary>
    Protected Overridable Sub InitializeDefaultSettings()
        Logging.LogVerbose(String.Format("Initializing default settings of {0}", Me.GetType.Name))
    End Sub

    ''' <summary>
    ''' Pre-processors each run to completion on this thread before traversal begins, sharing
    ''' this root and resource container. Overrides must call the base to keep this behaviour.
    ''' </summary>
    Protected Overridable Sub Initialize()
        Logging.LogVerbose(String.Format("Initializing {0}", Me.GetType.Name))

        If PreProcessors IsNot Nothing Then
            For Each processor As ComponentProcessor In PreProcessors
                processor.Start(ResourceContainer, RootComponent)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Called from Finally, so post-processors run even after traversal fails. Overrides must
    ''' call the base to keep them.
    ''' </summary>
    Protected Overridable Sub Terminate()
        If PostProcessors IsNot Nothing Then
            For Each processor As ComponentProcessor In PostProcessors
                processor.Start(ResourceContainer, RootComponent)
            Next
        End If

        Logging.LogVerbose(String.Format("Terminating {0}", Me.GetType.Name))
    End Sub

    ''' <summary>
    ''' The base sets the PreProcessing status, so overrides should call it before doing their
    ''' own work.
    ''' </summary>
    Protected Overridable Sub PreProcessComponent(ByVal component As Component)
        Logging.LogVerbose(String.Format("PreProcessing component {0}", component))

        SetComponentStatus(component, ComponentProcessorStatus.PreProcessing)
    End Sub

    ''' <summary>
    ''' The base sets the PostProcessing status, so overrides should call it before doing their
    ''' own work.
    ''' </summary>
    Protected Overridable Sub PostProcessComponent(ByVal component As Component)
        Logging.LogVerbose(String.Format("PostProcessing component {0}", component))

        SetComponentStatus(component, ComponentProcessorStatus.PostProcessing)
    End Sub

    Protected Overridable Function ShouldPostProcessComponent(ByVal component As Component) As Boolean
        Return True
    End Function

    Protected Overridable Function ShouldPreProcessComponent(ByVal component As Component) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' A missing or unparseable RecurseChildComponents attribute yields False. Boolean.TryParse
    ''' ignores case and surrounding whitespace, so " true " recurses.
    ''' </summary>
    Protected Overridable Function ShouldProcessChildComponents(ByVal component As Component) As Boolean
        Dim result As Boolean = False

        If Me.Source.@RecurseChildComponents IsNot Nothing Then
            Boolean.TryParse(Me.Source.@RecurseChildComponents, result)
        End If

        Return result
    End Function

    ''' <summary>
    ''' ClassName and Name both receive the short type name, not the full one.
    ''' </summary>
    Private Shared Function CreateDefinition(ByVal t As Type) As XElement
        Dim componentProcessorDefinition As XElement

        componentProcessorDefinition = <dm:ComponentProcessorDefinition>
                                               <dm:PreProcessors/>
                                               <dm:PostProcessors/>
                                           </dm:ComponentProcessorDefinition>

        componentProcessorDefinition.@Id = "TempId"
        componentProcessorDefinition.@ClassName = t.Name
        componentProcessorDefinition.@AssemblyLocation = System.IO.Path.GetFileName(t.Assembly.Location)
        componentProcessorDefinition.@Name = componentProcessorDefinition.@ClassName

        Return componentProcessorDefinition
    End Function

    ''' <summary>
    ''' Raised on the thread that ran the traversal, from the Finally block in DoStart.
    ''' </summary>
    Public Event Terminated As EventHandler
    Protected Overridable Sub OnTerminated(ByVal e As EventArgs)
        RaiseEvent Terminated(Me, e)
    End Sub

End Class
