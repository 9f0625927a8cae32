' Drives a user-written export script through a component traversal: the script file is compiled
' in a ScriptHost, given a LegacyExportApi object named CustomExport, and checked for five
' required entry points. Initialize compiles, validates and calls StartTraverseNotify;
' PreProcessComponent calls ValidateComponent and the optional StartSubAssembly;
' PostProcessComponent calls SubAssemblyFinished. Terminate calls MainAssemblyFinished and
' FinishTraverseNotify, then discards the host. A hook returning Nothing or True lets the export
' go on, and any other value aborts it with an exception. _status records whether the run is still
' good and is handed to FinishTraverseNotify.
Imports SolbeLia.Interfaces
Imports SolbeLia.Scripting
Imports System.IO
Imports System.Linq
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Library.Settings


<ComponentProcessor()> _
Public Class ScriptHostExportProcessor
    Inherits ComponentProcessor



    ''' <summary>
    ''' Set from the General/ExportScriptPath setting or by the string constructor; the
    ''' parameterless constructor leaves it Nothing.
    ''' </summary>
    Private _exportScriptPath As String
    ''' <summary>
    ''' True once StartTraverseNotify accepts a path, reset to False whenever a pre- or
    ''' post-processing hook throws.
    ''' </summary>
    Private _status As Boolean
    ''' <summary>
    ''' Exists only between InitializeScript and TerminateScript; every Call* method reads it.
    ''' </summary>
    Private _scriptHost As ScriptHost

#Region "Constructors"

    Public Sub New()
        MyBase.New(GetType(ScriptHostExportProcessor))

    End Sub

    Public Sub New(ByVal source As XElement)
        MyBase.New(source)
        Me._exportScriptPath = Me.Settings.Sections("General").Settings("ExportScriptPath").Value
    End Sub

    Public Sub New(ByVal scriptFileName As String)
        MyBase.New(GetType(ScriptHostExportProcessor))
        Me._exportScriptPath = scriptFileName
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property ExportScriptPath() As String
        Get
            Return _exportScriptPath
        End Get
    End Property

    Public ReadOnly Property Status() As Boolean
        Get
            Return Me._status
        End Get
    End Property
#End Region

#Region "Base class Overrides"

    ''' <summary>
    ''' The order matters: validation needs the compiled host, and StartTraverseNotify should only
    ''' run once all required methods are known to exist. Any exception from these steps propagates
    ''' out of Initialize.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()

        InitializeScript()
        ValidateScript()


        CallStartTraverseNotify()
    End Sub

    Protected Overrides Sub Terminate()
        MyBase.Terminate()

        ' If MainAssemblyFinished throws, FinishTraverseNotify is skipped. The exception goes to
        ' ExceptionHandling.HandleException and is rethrown only when that returns True; otherwise
        ' it is swallowed.
        Try
            CallMainAssemblyFinished()
            CallFinishTraverseNotify()
        Catch ex As Exception
            If ExceptionHandling.HandleException(ex) Then
                'ExceptionPolicy asks for termination by rethrowing
                Throw
            End If
        Finally
            ' The host is released in Finally so it is dropped even when a hook fails or the
            ' exception is rethrown.
            TerminateScript()
        End Try
    End Sub


    Protected Overrides Function ShouldPreProcessComponent(component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Sub PreProcessComponent(component As Component)
        MyBase.PreProcessComponent(component)
        ' A failure from either hook marks the run as failed before rethrowing, so a later
        ' FinishTraverseNotify receives False.
        Try
            CallValidateComponent(component)
            CallStartSubAssembly(component)
        Catch ex As Exception
            Me._status = False
            Throw
        End Try
    End Sub

    Protected Overrides Function ShouldPostProcessComponent(component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Sub PostProcessComponent(component As Component)
        MyBase.PostProcessComponent(component)

        Try
            ' SubAssemblyFinished is required, so unlike StartSubAssembly it is called without a
            ' MethodExists check.
            CallSubAssemblyFinished(component)
        Catch ex As Exception
            Me._status = False
            Throw
        End Try
    End Sub

#End Region

#Region "Script execution"

    Private Sub InitializeScript()
        Try
            Logging.LogVerbose("Creating script host...")

            _scriptHost = New ScriptHost()
            'Determine script language based on extension
            Select Case System.IO.Path.GetExtension(Me._exportScriptPath).ToUpper
                Case ".VBS"
                    Me._scriptHost.Language = "VBScript"
                Case ".VB"
                    Me._scriptHost.Language = "VB"
                Case ".CS"
                    Me._scriptHost.Language = "C#"
            End Select

            'Add the script to the host
            Logging.LogVerbose("Reading script...")
            Using reader = New StreamReader(Me._exportScriptPath)
                Me._scriptHost.Script = reader.ReadToEnd()
            End Using

            'Add the Api object to the script as CustomExport
            Dim objectRef As New ObjectReference("CustomExport", New LegacyExportApi())

            ' Scripts reach the API through the name CustomExport.
            Me._scriptHost.ObjectReferences.Add(objectRef)
            ' The script class the host generates names the object's type and, in its constructor, the
            ' collection of object references: the compile is given both assemblies.
            Me._scriptHost.AssemblyReferences.Add(New AssemblyReference(GetType(LegacyExportApi).Assembly))
            Me._scriptHost.AssemblyReferences.Add(New AssemblyReference(GetType(ObjectReferenceCollection).Assembly))

            Logging.LogVerbose("Compiling script...")
            Me._scriptHost.Compile()

            ' Or evaluates both sides, so Implementation is read even when IsCompiled is False.
            If Not Me._scriptHost.IsCompiled Or Me._scriptHost.Implementation Is Nothing Then
                Throw New ScriptHostExportException("ScriptHost did not compile properly")
            End If

        Catch ex As Exception
            ' Every failure, including the compile check above, is wrapped here, so the specific
            ' cause is found in InnerException.
            Throw New ScriptHostExportException("Unhandled exception occured in InitializeScript", ex)
        End Try
    End Sub

    ''' <summary>
    ''' All five names are checked before throwing, so MissingMethods lists every gap at once.
    ''' StartSubAssembly is optional and is looked up only when it is called.
    ''' </summary>
    Private Sub ValidateScript()
        Logging.LogVerbose("Validating script...")

        'Check if the script compiled properly
        If Not _scriptHost.IsCompiled Then
            Throw New ScriptValidationFailedException("ScriptHost is not compiled")
        End If

        'Check if all required methods are implemented
        Dim missingMethods As New List(Of String)
        If Not MethodExists("StartTraverseNotify") Then
            missingMethods.Add("StartTraverseNotify")
        End If
        If Not MethodExists("ValidateComponent") Then
            missingMethods.Add("ValidateComponent")
        End If
        If Not MethodExists("SubAssemblyFinished") Then
            missingMethods.Add("SubAssemblyFinished")
        End If
        If Not MethodExists("MainAssemblyFinished") Then
            missingMethods.Add("MainAssemblyFinished")
        End If
        If Not MethodExists("FinishTraverseNotify") Then
            missingMethods.Add("FinishTraverseNotify")
        End If

        If missingMethods.Count > 0 Then
            Throw New ScriptValidationFailedException("Script is not a valid export script", missingMethods.ToArray())
        End If

    End Sub

    ''' <summary>
    ''' Matching ignores case, so a script defining validatecomponent satisfies ValidateComponent.
    ''' </summary>
    Private Function MethodExists(ByVal methodName As String) As Boolean
        Dim query = From method In _scriptHost.Methods
                                Where method.Name.Equals(methodName, StringComparison.CurrentCultureIgnoreCase)
                      Select method

        If query.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub TerminateScript()
        Logging.LogVerbose("Terminating script engine...")
        _scriptHost = Nothing
    End Sub


    Private Sub CallStartTraverseNotify()

        Try
            ' Previous export paths are stored per script, keyed by the script's file name without
            ' extension: "C:\Scripts\MyExport.vbs" uses the Export/MyExport section of
            ' ApplicationSettings.
            Dim key As String = System.IO.Path.GetFileNameWithoutExtension(Me._exportScriptPath)
            Dim settings As SettingResource = ResourceContainer.Resources("ApplicationSettings")

            Dim initialExportPath As String = settings.Sections("Export").Sections(key).Settings("PreviousExportPath").Value
            ' The script receives the last used path and the root component and returns the path
            ' to use now.
            Dim path = _scriptHost.Implementation.Invoke("StartTraverseNotify", New Object() {initialExportPath, Me.RootComponent})

            ' Nothing or False aborts. Any other value is turned into a string and saved as the
            ' next starting path before the run is marked good.
            If path Is Nothing Or Object.Equals(False, path) Then
                Throw New ExportAbortedByScriptException("Export was aborted by script when calling StartTraverseNotify method", Me.RootComponent, path)
            Else
                settings.Sections("Export").Sections(key).Settings("PreviousExportPath").Value = path.ToString
                Me._status = True
            End If
        Catch ex As Exception
            ' The abort exception above is caught here too, so callers see it as the
            ' InnerException of a ScriptHostExportException.
            Throw New ScriptHostExportException("Unhandled exception occured in CallStartTraverseNotify", ex)
        End Try
    End Sub

    Private Sub CallValidateComponent(ByVal component As Component)
        Try
            ' A result of Nothing passes without logging. False or any other non-True value, such
            ' as a message string, raises ComponentValidationFailedException carrying that value.
            Dim result = _scriptHost.Implementation.Invoke("ValidateComponent", component)

            If result IsNot Nothing Then
                If Object.Equals(result, True) Then
                    Logging.LogVerbose(String.Format("ValidateComponent returned {0}", result.ToString))
                Else
                    Throw New ComponentValidationFailedException("Component validation failed", component, result)
                End If
            End If

        Catch ex As Exception
            Throw New ScriptHostExportException("Unhandled exception occured in CallValidateComponent", ex)
        End Try
    End Sub

    Private Sub CallStartSubAssembly(ByVal component As Component)
        Try
            If MethodExists("StartSubAssembly") Then
                Dim result = _scriptHost.Implementation.Invoke("StartSubAssembly", component)
                If result IsNot Nothing Then
                    If Object.Equals(result, True) Then
                        Logging.LogVerbose(String.Format("StartSubAssembly returned {0}", result.ToString))
                    Else
                        ' Unlike the other aborts, this one carries no component or result.
                        Throw New ExportAbortedByScriptException("Export was aborted by script in CallStartSubAssembly")
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New ScriptHostExportException("Unhandled exception occured in CallStartSubAssembly", ex)
        End Try
    End Sub

    Private Sub CallSubAssemblyFinished(ByVal component As Component)
        Try
            ' The component's children are copied into an ArrayList and passed along with the
            ' component itself.
            Dim childComponents = New ArrayList(component.ChildComponents)
            Dim result = Me._scriptHost.Implementation.Invoke("SubAssemblyFinished", New Object() {childComponents, component})

            If result IsNot Nothing Then
                If Object.Equals(result, True) Then
                    Logging.LogVerbose(String.Format("SubAssemblyFinished returned {0}", result.ToString))
                Else
                    Throw New ExportAbortedByScriptException("Export was aborted by script in CallSubAssemblyFinished", component, result)
                End If
            End If
        Catch ex As Exception
            Throw New ScriptHostExportException("Unhandled exception occured in CallSubAssemblyFinished", ex)
        End Try
    End Sub

    Private Sub CallMainAssemblyFinished()
        Try
            Dim childComponents = New ArrayList(Me.RootComponent.ChildComponents)
            Dim result = Me._scriptHost.Implementation.Invoke("MainAssemblyFinished", New Object() {childComponents, Me.RootComponent})
            If result IsNot Nothing Then
                If Object.Equals(result, True) Then
                    Logging.LogVerbose(String.Format("MainAssemblyFinished returned {0}", result.ToString))
                Else
                    Throw New ExportAbortedByScriptException("Export was aborted by script in CallMainAssemblyFinished", Me.RootComponent, result)
                End If

            End If
        Catch ex As Exception
            Throw New ScriptHostExportException("Unhandled exception occured in CallMainAssemblyFinished", ex)
        End Try
    End Sub

    Private Sub CallFinishTraverseNotify()
        Try
            ' The script learns whether the run stayed successful; its return value is ignored.
            Me._scriptHost.Implementation.Invoke("FinishTraverseNotify", Me._status)
        Catch ex As Exception
            Throw New ScriptHostExportException("Unhandled exception occured in CallFinishTraverseNotify", ex)
        End Try
    End Sub


#End Region

End Class
