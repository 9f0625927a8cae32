' A WPF dependency object that exposes a resource dictionary, profile, user interface element,
' error list, message and license flag as dependency properties, with the macro folder state held
' in plain fields. License state is read by CheckSecurity through CreateActivationProvider. When a
' refresh is requested, RefreshCallback calls CheckSecurity again on the dispatcher thread with
' refresh turned off, so each refresh ends after one pass. The profile, document, mode and macro
' operations here only write a trace line, or do nothing, and are overridable. The other types in
' the file carry resource events, exceptions and errors.
Imports SolbeLia.Wpf
Imports SolbeLia.Interfaces
Imports System.Windows
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Public Class ResourceContainer
    Inherits ThreadSafeDependencyObject
    Implements IResourceContainer

#Region " Public Fields "

    ''' <summary>
    ''' This default dictionary is created once, when the property is registered. Each instance
    ''' sets its own dictionary in the constructor, so the default is not shared between them.
    ''' </summary>
    Public Shared ReadOnly ResourcesProperty As DependencyProperty = _
        DependencyProperty.Register("Resources", GetType(ResourceDictionary), GetType(ResourceContainer), _
        New FrameworkPropertyMetadata(New ResourceDictionary()))
    Public Shared ReadOnly ProfileProperty As DependencyProperty = _
        DependencyProperty.Register("Profile", GetType(Profile), GetType(ResourceContainer), _
        New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly UserInterfaceProperty As DependencyProperty = _
        DependencyProperty.Register("UserInterface", GetType(UIElement), GetType(ResourceContainer), _
        New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' Errors, Profile and UserInterface default to Nothing, so their getters return Nothing until
    ''' a value is set through SetValue.
    ''' </summary>
    Public Shared ReadOnly ErrorsProperty As DependencyProperty = _
        DependencyProperty.Register("Errors", GetType(ResourceErrorCollection), GetType(ResourceContainer), _
        New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly MessageProperty As DependencyProperty = _
        DependencyProperty.Register("Message", GetType(String), GetType(ResourceContainer), _
        New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly IsLicenseValidProperty As DependencyProperty = _
        DependencyProperty.Register("IsLicenseValid", GetType(Boolean), GetType(ResourceContainer), _
        New FrameworkPropertyMetadata(False))

#End Region ' Public Fields

    Private _macroFolderPath As String
    ''' <summary>
    ''' Created once per instance and never replaced, so a binding to MacroFiles stays on the same
    ''' collection; nothing in this class adds to it.
    ''' </summary>
    Private _macroFiles As ObservableCollection(Of IO.FileInfo) = New ObservableCollection(Of IO.FileInfo)
    Private _selectedMacroFile As String

    Public Sub New()
        MyBase.New()
        SetValue(ResourcesProperty, New ResourceDictionary())
    End Sub

#Region " Public Interface "

    Public ReadOnly Property Resources As ResourceDictionary Implements IResourceContainer.Resources
        Get
            ' GetValue returns Object, and the implicit cast to the property type relies on Option
            ' Strict being off; the same holds for every getter below.
            Return GetValue(ResourcesProperty)
        End Get
    End Property

    Public ReadOnly Property Profile As Profile
        Get
            Return GetValue(ProfileProperty)
        End Get
    End Property

    Public ReadOnly Property UserInterface As UIElement
        Get
            Return GetValue(UserInterfaceProperty)
        End Get
    End Property

    Public ReadOnly Property Errors As ResourceErrorCollection
        Get
            Return GetValue(ErrorsProperty)
        End Get
    End Property

    Public Property Message As String
        Get
            Return GetValue(MessageProperty)
        End Get
        Set(ByVal value As String)
            SetValue(MessageProperty, value)
        End Set
    End Property

    Public Property IsLicenseValid As Boolean
        Get
            Return GetValue(IsLicenseValidProperty)
        End Get
        Private Set(ByVal value As Boolean)
            SetValue(IsLicenseValidProperty, value)
        End Set
    End Property

#End Region

#Region " Public Interface "

    ''' <summary>
    ''' When the global provider type is Unknown, a new QlmProvider is tried first and returned only
    ''' if it is valid and set to online activation. Because And does not short-circuit, both checks
    ''' run. Any other type, or a failed check, falls through to the global provider.
    ''' </summary>
    Public Function CreateActivationProvider() As Security.ActivationProvider
        Select Case Security.ActivationProvider.GlobalProviderType
            Case Security.ActivationProviderType.Unknown
                Dim defaultProvider As New Security.QlmProvider
                If defaultProvider.IsValid And defaultProvider.SelectedActivationType = Security.ActivationType.OnLine Then
                    Return defaultProvider
                End If
        End Select

        Return SolbeLia.Security.ActivationProvider.CreateGlobalProvider()
    End Function
    ''' <summary>
    ''' Each call builds a new provider and copies its IsValid into IsLicenseValid. With tryRefresh
    ''' set, it records the start time and asks the provider to refresh, passing RefreshCallback to
    ''' run when the refresh completes.
    ''' </summary>
    Public Sub CheckSecurity(Optional ByVal tryRefresh As Boolean = False)
        Trace.WriteLine("Check security.")

        Dim activationProvider = CreateActivationProvider()
        IsLicenseValid = activationProvider.IsValid
        If tryRefresh Then
            _refreshStartTime = Date.Now
            activationProvider.RefreshLicense(AddressOf RefreshCallback)
        End If
    End Sub
    ''' <summary>
    ''' The callback may arrive on a worker thread, and dependency properties must be set on the
    ''' dispatcher thread. Invoke is synchronous, so the caller waits until the check is done.
    ''' Passing False stops CheckSecurity from starting a second refresh.
    ''' </summary>
    Public Sub RefreshCallback()
        If Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            CheckSecurity()
        Else
            Dispatcher.Invoke(New Action(Of Boolean)(AddressOf CheckSecurity), System.Windows.Threading.DispatcherPriority.Normal, False)
        End If
    End Sub
    ''' <summary>
    ''' The base version only traces the path; it does not load anything or set Profile.
    ''' </summary>
    Public Overridable Sub ActivateProfile(ByVal path As String)
        Trace.WriteLine("Loading profile: " & path)
    End Sub
    Public Overridable Sub BrowseProfile()
        Trace.WriteLine("Browse profile...")
    End Sub
    Public Overridable Sub ReloadProfile()
        Trace.WriteLine("Reloading profile...")
    End Sub
    Public Overridable Sub EditProfile()
        Trace.WriteLine("Opening profile in Profile Editor...")
    End Sub
    Public Overridable Sub SetApplicationMode(ByVal modeKey As String)
        Trace.WriteLine("Setting application mode: " & modeKey)
    End Sub
    Public Overridable Sub OpenDocument(ByVal path As String)
        Trace.WriteLine("Opening document: " & path)
    End Sub
    Public Overridable Sub CloseDocument(ByVal path As String, ByVal saveChanges As Boolean)
        Trace.WriteLine("Closing document: " & path)
    End Sub
    Public Overridable Sub SetApplicationModeAndOpenDocument(ByVal modeKey As String, ByVal documentPath As String)
        Trace.WriteLine("Setting application mode: " & modeKey & " and open document: " & documentPath)
    End Sub
    ''' <summary>
    ''' The base version ignores avoidSavingReferences and traces the same text as the two-argument
    ''' overload.
    ''' </summary>
    Public Overridable Sub SetApplicationModeAndOpenDocument(ByVal modeKey As String, ByVal documentPath As String, avoidSavingReferences As Boolean)
        Trace.WriteLine("Setting application mode: " & modeKey & " and open document: " & documentPath)
    End Sub

    ''' <summary>
    ''' Unlike the other base operations, this one does not even write a trace line.
    ''' </summary>
    Public Overridable Sub SetApplicationModeAndCloseDocument(ByVal modeKey As String, ByVal documentPath As String)
    End Sub

    Private _refreshStartTime As DateTime
#End Region

    Public Overridable Sub UpdateMacroList()
        Trace.WriteLine("Updating macro list...")
    End Sub

    Public Overridable Sub RunMacro(filePath As String, moduleName As String, methodName As String)
        Trace.WriteLine("Running macro: " & filePath)
    End Sub

    ''' <summary>
    ''' Returns the application's assembly information through the My namespace.
    ''' </summary>
    Public ReadOnly Property AssemblyInfo As ApplicationServices.AssemblyInfo
        Get
            Return My.Application.Info
        End Get
    End Property

    Public Property MacroFolderPath As String
        Get
            Return _macroFolderPath
        End Get
        Set(ByVal value As String)
            ' The path is stored before UpdateMacroList runs so that an override sees the new
            ' value. The list update runs on every assignment, even when the value is unchanged,
            ' and no change notification is raised.
            _macroFolderPath = value
            UpdateMacroList()
        End Set
    End Property

    Public ReadOnly Property MacroFiles As ObservableCollection(Of IO.FileInfo)
        Get
            Return _macroFiles
        End Get
    End Property

    Public Property SelectedMacroFile As String
        Get
            Return _selectedMacroFile
        End Get
        Set(ByVal value As String)
            ' A plain field with no change notification, so a binding does not see values set from
            ' code.
            _selectedMacroFile = value
            Trace.WriteLine("Selected macro file changed to: " & value)
        End Set
    End Property


#Region " Events "

    ''' <summary>
    ''' VB allows RaiseEvent only inside the declaring class, so derived classes raise these events
    ''' through the protected On methods.
    ''' </summary>
    Public Event ResourcesChanging As ResourceEventHandler
    Protected Sub OnResourcesChanging(ByVal e As ResourceEventArgs)
        RaiseEvent ResourcesChanging(Me, e)
    End Sub
    Public Event ResourcesChanged As ResourceEventHandler
    Protected Sub OnResourcesChanged(ByVal e As ResourceEventArgs)
        RaiseEvent ResourcesChanged(Me, e)
    End Sub

#End Region ' Events

End Class

''' <summary>
''' Carries the dictionary passed to the constructor unchanged, which may be Nothing.
''' </summary>
Public Class ResourceEventArgs
    Inherits EventArgs

    Private _resources As ResourceDictionary

    Public Sub New(ByVal resources As ResourceDictionary)
        _resources = resources
    End Sub

    Public ReadOnly Property Resources As ResourceDictionary
        Get
            Return _resources
        End Get
    End Property

End Class

''' <summary>
''' The constructor taking SerializationInfo lets the exception be rebuilt when it is deserialized.
''' </summary>
<Serializable()> _
Public Class ResourceContainerException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub
    Public Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(Info, Context)
    End Sub

End Class

''' <summary>
''' An immutable description paired with an optional exception; the one-argument constructor leaves
''' Exception as Nothing.
''' </summary>
Public Class ResourceError

    Private _exception As Exception
    Private _description As String

    Public Sub New(ByVal description As String)
        _description = description
    End Sub
    Public Sub New(ByVal description As String, ByVal ex As Exception)
        _description = description
        _exception = ex
    End Sub

    Public ReadOnly Property Exception As Exception
        Get
            Return _exception
        End Get
    End Property
    Public ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property

End Class

''' <summary>
''' Handled starts True for an empty collection, and every add, remove, replace, move or reset sets
''' it to False. For example, the first Add flips Handled to False and raises a Handled
''' PropertyChanged; a second Add raises nothing for Handled because the value is already False. A
''' consumer sets Handled back to True after dealing with the errors.
''' </summary>
Public Class ResourceErrorCollection
    Inherits ObservableCollection(Of ResourceError)

    Private _handled As Boolean

    Public Sub New()
        MyBase.New()

        _handled = True
    End Sub

    Public Property Handled As Boolean
        Get
            Return _handled
        End Get
        Set(ByVal value As Boolean)
            ' Returning on an equal value means PropertyChanged is raised only on a real change.
            If _handled = value Then Return
            _handled = value

            OnPropertyChanged(New PropertyChangedEventArgs("Handled"))
        End Set
    End Property

    Protected Overrides Sub OnCollectionChanged(ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' The base call runs first, so collection listeners see the change before Handled is
        ' flipped.
        MyBase.OnCollectionChanged(e)

        Handled = False
    End Sub

End Class

''' <summary>
''' The handler signature shared by ResourcesChanging and ResourcesChanged.
''' </summary>
Public Delegate Sub ResourceEventHandler(ByVal sender As Object, ByVal e As ResourceEventArgs)
