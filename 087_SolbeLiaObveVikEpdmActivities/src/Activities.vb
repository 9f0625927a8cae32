' Workflow activities that act on a PDM vault through the SolbeLia wrapper: they collect
' variable/value pairs, batch-update file variables, search, lock, unlock or revert files, and
' read the local root folder path. Most Execute methods first fetch the host with GetObveVik and
' run only when there is no host or no cancellation has been requested; they then call the base
' Execute before reading any argument. Activities that expose an optional delegate (SetValue,
' UseResults, UsePath) schedule it when it has a handler and complete through its callback;
' otherwise they call OnCompleted directly. FileActivity resolves the file once, so CheckOut,
' CheckIn and UndoCheckOut only supply the vault operation.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports Microsoft.VisualBasic.Activities
''' <summary>
''' Appends one VariableValuePair to a list supplied by the workflow, so that later activities can
''' apply the collected pairs together.
''' </summary>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class SetVariableValuePair
    Inherits VaultActivity
    
    ''' <summary>
    ''' The defaults bind Variable and Value to Visual Basic expressions named "Variable" and
    ''' "Value", which resolve at run time against workflow variables or arguments of those names in
    ''' scope, and VariableValues starts as a list created here.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.VariableValues = New InArgument(Of List(Of VariableValuePair))(New List(Of VariableValuePair))
        Me.Variable = New InArgument(Of IEpdmVariable)(DirectCast(New VisualBasicValue(Of IEpdmVariable)("Variable"),Activity(Of IEpdmVariable)))
        Me.Value = New InArgument(Of String)(DirectCast(New VisualBasicValue(Of String)("Value"),Activity(Of String)))
    End Sub
    
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Name of variable to update.")>  _
    Public Property VariableValues As InArgument(Of List(Of VariableValuePair))
    
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Variable to update.")>  _
    Public Property Variable As InArgument(Of IEpdmVariable)
    
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Variable value.")>  _
    Public Property Value As InArgument(Of String)
    
    ''' <summary>
    ''' Optional delegate. When it has a handler, the pair is built from the delegate's outputs
    ''' instead of straight from the Variable and Value arguments.
    ''' </summary>
    <Browsable(false)>  _
    Public Property SetValue As SetVariableValuePairDelegate
    
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        Dim host As ObveVikImplementation = MyBase.GetObveVik(context)
        If ((host Is Nothing)  _
                    OrElse (host.IsCancellationRequested = false)) Then 
            MyBase.Execute(context)
            ' A disabled activity completes at once and leaves the list untouched.
            If (Me.IsEnabled.Get(context) = false) Then 
                Me.OnCompleted(context)
                Return
            End If
            ' With no list there is nowhere to append, so the activity completes without building
            ' a pair.
            If (Me.VariableValues.Get(context) Is Nothing) Then 
                Me.OnCompleted(context)
                Return
            End If
            Dim vvp As VariableValuePair
            ' Without a delegate handler the pair is built synchronously from this activity's own
            ' arguments, and the activity completes in this same call.
            If ((Me.SetValue Is Nothing)  _
                        OrElse (Me.SetValue.Handler Is Nothing)) Then 
                vvp = New VariableValuePair
                vvp.Value = Me.Value.Get(context)
                vvp.Variable = Me.Variable.Get(context)
                ' Validation runs before Add, so a pair with a null variable or value makes the
                ' activity fail and never reaches the list.
                ValidatePair(vvp)
                Me.VariableValues.Get(context).Add(vvp)
                Me.OnCompleted(context)
                Return
            End If
            ' The delegate gets no inputs; only its outputs matter, and OnValueCompleted reads
            ' them.
            Dim parameters As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
            ' Completion is deferred: OnCompleted runs inside OnValueCompleted after the delegate
            ' finishes.
            context.ScheduleDelegate(Me.SetValue, parameters, New DelegateCompletionCallback(AddressOf OnValueCompleted), Nothing)
        End If
    End Sub
    
    ''' <summary>
    ''' Throws a VaultActivityException whose message starts with the concrete type name, for
    ''' example "SetVariableValuePair: value is null." An empty string is not null, so it passes.
    ''' </summary>
    Private Sub ValidatePair(ByVal vv As VariableValuePair)
        If (vv.Variable Is Nothing) Then 
            Throw New VaultActivityException(String.Format("{0}: variable is null.", Me.GetType.Name))
        End If
        If (vv.Value Is Nothing) Then 
            Throw New VaultActivityException(String.Format("{0}: value is null.", Me.GetType.Name))
        End If
    End Sub
    
    ''' <summary>
    ''' Merges the delegate's outputs with this activity's arguments. Each output that comes back
    ''' null falls back to the matching argument. For example, delegate outputs Variable = X and
    ''' Value = Nothing with the Value argument "A" give the pair (X, "A"). The pair is then
    ''' validated, appended and the activity completed.
    ''' </summary>
    Private Sub OnValueCompleted(ByVal context As NativeActivityContext, ByVal instance As ActivityInstance, ByVal output As IDictionary(Of String, Object))
        Dim v As IEpdmVariable = CType(output("Variable"),IEpdmVariable)
        If (v Is Nothing) Then 
            v = Me.Variable.Get(context)
        End If
        Dim newValue As String = CStr(output("Value"))
        If (newValue Is Nothing) Then 
            newValue = Me.Value.Get(context)
        End If
        Dim vp As List(Of VariableValuePair) = Me.VariableValues.Get(context)
        Dim result As VariableValuePair = New VariableValuePair
        result.Variable = v
        result.Value = newValue
        ValidatePair(result)
        vp.Add(result)
        Me.OnCompleted(context)
    End Sub
End Class

''' <summary>
''' Writes a dictionary of variable name to value into every configuration of one file in a single
''' batch call.
''' </summary>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class BatchUpdateVariables
    Inherits VaultActivity
    
    ''' <summary>
    ''' File defaults to the expression "File", so it binds to a workflow variable of that name when
    ''' the designer leaves it unset.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.File = New InArgument(Of IEpdmFile)(DirectCast(New VisualBasicValue(Of IEpdmFile)("File"),Activity(Of IEpdmFile)))
    End Sub
    
    <RequiredArgument>  _
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Variable values.")>  _
    Public Property VariableValues As InArgument(Of Dictionary(Of String, String))
    
    <RequiredArgument>  _
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("File whose variables to update.")>  _
    Public Property File As InArgument(Of IEpdmFile)
    
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        Dim host As ObveVikImplementation = MyBase.GetObveVik(context)
        If ((host Is Nothing)  _
                    OrElse (host.IsCancellationRequested = false)) Then 
            MyBase.Execute(context)
            If (Me.IsEnabled.Get(context) = false) Then 
                Me.OnCompleted(context)
                Return
            End If
            Dim vault As VaultConnection = MyBase.GetVaultConnection(context)
            ' Without a vault connection the method returns without calling OnCompleted.
            If (vault Is Nothing) Then 
                Return
            End If
            ' Only the wrapper's concrete File type has the batch method. Any other IEpdmFile, or
            ' null, makes the activity complete without updating anything.
            Dim pdmFile As Global.SolbeLia.SolidWorks.PdmEnterprise.File = TryCast(Me.File.Get(context),Global.SolbeLia.SolidWorks.PdmEnterprise.File)
            If (pdmFile Is Nothing) Then 
                Me.OnCompleted(context)
                Return
            End If
            Dim pairs As Dictionary(Of String, String) = Me.VariableValues.Get(context)
            pdmFile.BatchUpdateVariableValuesToAllConfigurations(pairs)
            Me.OnCompleted(context)
        End If
    End Sub
End Class

''' <summary>
''' Runs a vault search configured from its arguments, publishes the hits through Results and
''' optionally hands them to a child delegate.
''' </summary>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class Search
    Inherits VaultActivity
    
    ''' <summary>
    ''' The defaults search files but not folders, both locked and unlocked files, recursively, from
    ''' folder id 0 with state id 0 and no historic states. SearchVariables gets no default here.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.SearchPattern = New InArgument(Of String)(DirectCast(New VisualBasicValue(Of String),Activity(Of String)))
        Me.IncludeFiles = New InArgument(Of Boolean)(DirectCast(New VisualBasicValue(Of Boolean)("True"),Activity(Of Boolean)))
        Me.IncludeFolders = New InArgument(Of Boolean)(DirectCast(New VisualBasicValue(Of Boolean)("False"),Activity(Of Boolean)))
        Me.LockedFiles = New InArgument(Of Boolean)(DirectCast(New VisualBasicValue(Of Boolean)("True"),Activity(Of Boolean)))
        Me.UnlockedFiles = New InArgument(Of Boolean)(DirectCast(New VisualBasicValue(Of Boolean)("True"),Activity(Of Boolean)))
        Me.Recursive = New InArgument(Of Boolean)(DirectCast(New VisualBasicValue(Of Boolean)("True"),Activity(Of Boolean)))
        Me.StartFolderId = New InArgument(Of Integer)(DirectCast(New VisualBasicValue(Of Integer)("0"),Activity(Of Integer)))
        Me.StateId = New InArgument(Of Integer)(DirectCast(New VisualBasicValue(Of Integer)("0"),Activity(Of Integer)))
        Me.VersionComment = New InArgument(Of String)(DirectCast(New VisualBasicValue(Of String),Activity(Of String)))
        Me.HistoricStates = New InArgument(Of Boolean)(DirectCast(New VisualBasicValue(Of Boolean)("False"),Activity(Of Boolean)))
    End Sub
    
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Search pattern to use in searching.")>  _
    Public Property SearchPattern As InArgument(Of String)
    
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Variables whose values should be searched.")>  _
    Public Property SearchVariables As InArgument(Of Dictionary(Of Object, Object))
    
    <CategoryAttribute("Behavior")>  _
    <DescriptionAttribute("If set to True, includes Files in search results.")>  _
    Public Property IncludeFiles As InArgument(Of Boolean)
    
    <CategoryAttribute("Behavior")>  _
    <DescriptionAttribute("If set to True, includes Folders in search results.")>  _
    Public Property IncludeFolders As InArgument(Of Boolean)
    
    <CategoryAttribute("Behavior")>  _
    <DescriptionAttribute("If set to True, includes locked files in search results.")>  _
    Public Property LockedFiles As InArgument(Of Boolean)
    
    <CategoryAttribute("Behavior")>  _
    <DescriptionAttribute("If set to True, includes unlocked files in search results.")>  _
    Public Property UnlockedFiles As InArgument(Of Boolean)
    
    <CategoryAttribute("Behavior")>  _
    <DescriptionAttribute("If set to True, searches subdirectories recursively.")>  _
    Public Property Recursive As InArgument(Of Boolean)
    
    <RequiredArgument>  _
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Id of root folder where to start the search.")>  _
    Public Property StartFolderId As InArgument(Of Integer)
    
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Id of workflow state to be searched.")>  _
    Public Property StateId As InArgument(Of Integer)
    
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Version comment to be searched.")>  _
    Public Property VersionComment As InArgument(Of String)
    
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("If set to True, includes historic states in search.")>  _
    Public Property HistoricStates As InArgument(Of Boolean)
    
    <CategoryAttribute("Output")>  _
    <DescriptionAttribute("Returns the search result.")>  _
    Public Property Results As OutArgument(Of IEnumerable(Of IEpdmSearchResult))
    
    ''' <summary>
    ''' Optional delegate that receives the search results as its "Value" argument.
    ''' </summary>
    <Browsable(false)>  _
    Public Property UseResults As UseValue(Of IEnumerable(Of IEpdmSearchResult))
    
    ''' <summary>
    ''' Unlike SetVariableValuePair, BatchUpdateVariables, FileActivity and GetRootFolderPath, this
    ''' Execute does not read IsEnabled, so it searches whenever the host check passes.
    ''' </summary>
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        Dim host As ObveVikImplementation = MyBase.GetObveVik(context)
        If ((host Is Nothing)  _
                    OrElse (host.IsCancellationRequested = false)) Then 
            MyBase.Execute(context)
            Dim vault As VaultConnection = MyBase.GetVaultConnection(context)
            ' Without a vault connection the method returns without setting Results or completing.
            If (vault Is Nothing) Then 
                Return
            End If
            ' Every argument is copied onto one wrapper Search object and Execute runs it against
            ' the open vault. The SearchResult sequence is assigned to the IEpdmSearchResult-typed
            ' Results below.
            Dim found As IEnumerable(Of SearchResult) = (New Global.SolbeLia.SolidWorks.PdmEnterprise.Search(vault.Vault) With {
                .HistoricStates = Me.HistoricStates.Get(context),
                .IncludeFiles = Me.IncludeFiles.Get(context),
                .IncludeFolders = Me.IncludeFolders.Get(context),
                .LockedFiles = Me.LockedFiles.Get(context),
                .UnlockedFiles = Me.UnlockedFiles.Get(context),
                .Recursive = Me.Recursive.Get(context),
                .SearchPattern = Me.SearchPattern.Get(context),
                .StateId = Me.StateId.Get(context),
                .VersionComment = Me.VersionComment.Get(context),
                .StartFolderId = Me.StartFolderId.Get(context),
                .Variables = Me.SearchVariables.Get(context)
            }).Execute
            ' Results is set before any delegate is scheduled, so the output holds the hits
            ' whether or not a UseResults handler exists.
            Me.Results.Set(context, found)
            If ((Not (Me.UseResults) Is Nothing)  _
                        AndAlso (Not (Me.UseResults.Handler) Is Nothing)) Then 
                Dim parameters As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                ' The key must match the delegate's argument name for the value to reach the
                ' handler.
                parameters("Value") = found
                ' OnCompleted is the completion callback, so the activity finishes only after the
                ' delegate body has run.
                context.ScheduleDelegate(Me.UseResults, parameters, AddressOf Me.OnCompleted, Nothing)
                Return
            End If
            Me.OnCompleted(context)
        End If
    End Sub
End Class

''' <summary>
''' Checks in a file given by its local path, unlocking it with the optional message only if it is
''' currently locked, so a file already checked in is left as it is.
''' </summary>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class CheckinLocalFile
    Inherits VaultActivity
    
    <RequiredArgument>  _
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Version comment to be searched.")>  _
    Public Property Path As InArgument(Of String)
    
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Message to save with this check-in.")>  _
    Public Property Message As InArgument(Of String)
    
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        Dim host As ObveVikImplementation = MyBase.GetObveVik(context)
        If ((host Is Nothing)  _
                    OrElse (host.IsCancellationRequested = false)) Then 
            MyBase.Execute(context)
            Dim vault As VaultConnection = MyBase.GetVaultConnection(context)
            ' The connection is opened on demand before the path lookup, because GetLocalVaultFile
            ' goes through the connection's Vault.
            If (vault.IsOpen = false) Then 
                vault.Open
            End If
            Dim file As Global.SolbeLia.SolidWorks.PdmEnterprise.File = vault.Vault.GetLocalVaultFile(Me.Path.Get(context))
            If file.IsLocked Then 
                file.Unlock(Me.Message.Get(context))
            End If
            Me.OnCompleted(context)
        End If
    End Sub
End Class

''' <summary>
''' Checks out a file given by its local path, locking it only when it is not already locked, so
''' running it twice has the same effect as running it once.
''' </summary>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class CheckOutLocalFile
    Inherits VaultActivity
    
    <RequiredArgument>  _
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Local path of file to be checked out.")>  _
    Public Property Path As InArgument(Of String)
    
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        Dim host As ObveVikImplementation = MyBase.GetObveVik(context)
        If ((host Is Nothing)  _
                    OrElse (host.IsCancellationRequested = false)) Then 
            MyBase.Execute(context)
            Dim vault As VaultConnection = MyBase.GetVaultConnection(context)
            If (vault.IsOpen = false) Then 
                vault.Open
            End If
            Dim file As Global.SolbeLia.SolidWorks.PdmEnterprise.File = vault.Vault.GetLocalVaultFile(Me.Path.Get(context))
            If file.IsLocked = false Then 
                file.Lock
            End If
            Me.OnCompleted(context)
        End If
    End Sub
End Class

''' <summary>
''' Base for activities that operate on one vault file. Execute resolves the File argument to the
''' wrapper's File type and calls HandleFile only when that works. In both cases the activity
''' completes right after, so a subclass's HandleFile must finish synchronously.
''' </summary>
<CLSCompliant(False)>
Public MustInherit Class FileActivity
    Inherits VaultActivity
    
    Protected MustOverride Sub HandleFile(ByVal c As NativeActivityContext, ByVal vaultFile As Global.SolbeLia.SolidWorks.PdmEnterprise.File)
    
    Protected Sub New()
        MyBase.New
        Me.File = New InArgument(Of IEpdmFile)(DirectCast(New VisualBasicValue(Of IEpdmFile)("File"),Activity(Of IEpdmFile)))
    End Sub
    
    <RequiredArgument>  _
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("File to operate with.")>  _
    Public Property File As InArgument(Of IEpdmFile)
    
    ''' <summary>
    ''' Returns Nothing both when the argument is null and when its value is an IEpdmFile of some
    ''' other type. Execute treats both the same way.
    ''' </summary>
    Protected Function GetFile(ByVal context As NativeActivityContext) As Global.SolbeLia.SolidWorks.PdmEnterprise.File
        Return TryCast(Me.File.Get(context), Global.SolbeLia.SolidWorks.PdmEnterprise.File) 
    End Function
    
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        Dim host As ObveVikImplementation = MyBase.GetObveVik(context)
        If ((host Is Nothing)  _
                    OrElse (host.IsCancellationRequested = false)) Then 
            MyBase.Execute(context)
            If (Me.IsEnabled.Get(context) = true) Then 
                Dim vaultFile As Global.SolbeLia.SolidWorks.PdmEnterprise.File = Me.GetFile(context)
                If (Not (vaultFile) Is Nothing) Then 
                    Me.HandleFile(context, vaultFile)
                    Me.OnCompleted(context)
                    Return
                End If
                Me.OnCompleted(context)
            End If
        End If
    End Sub
End Class

''' <summary>
''' Locks the file every time, with no IsLocked test as in CheckOutLocalFile.
''' </summary>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class CheckOut
    Inherits FileActivity
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Protected Overrides Sub HandleFile(ByVal c As NativeActivityContext, ByVal vaultFile As Global.SolbeLia.SolidWorks.PdmEnterprise.File)
        vaultFile.Lock
    End Sub
End Class

''' <summary>
''' Activity delegate whose single input, RootPath, carries the vault root path into a child
''' activity. GetRootFolderPath passes it under the key "RootPath", which must keep matching this
''' property name.
''' </summary>
Public Class VaultRootPathDelegate
    Inherits ActivityDelegate
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property RootPath As DelegateInArgument(Of String)
End Class

''' <summary>
''' Reads the local root folder path of the vault view, optionally ends it with a directory
''' separator, and publishes it through Result and an optional child delegate.
''' </summary>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class GetRootFolderPath
    Inherits VaultActivity
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <CategoryAttribute("Input")>  _
    <DescriptionAttribute("Should directory separator be added to path")>  _
    Public Property AppendDirectorySeparator As InArgument(Of Boolean)
    
    <CategoryAttribute("Output")>  _
    <DescriptionAttribute("Returns the root path of local vault view.")>  _
    Public Property Result As OutArgument(Of String)
    
    <Browsable(false)>  _
    Public Property UsePath As VaultRootPathDelegate
    
    ''' <summary>
    ''' This Execute skips the host cancellation check that the other activities make.
    ''' </summary>
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        MyBase.Execute(context)
        If (Me.IsEnabled.Get(context) = false) Then 
            Me.OnCompleted(context)
            Return
        End If 
        Dim value As String = Me.GetVaultConnection(context).Vault.RootFolderPath
        ' An empty or whitespace path fails the activity with an exception instead of producing a
        ' bad output.
        If String.IsNullOrWhiteSpace(value) Then 
            Throw new InvalidOperationException("Failed to get vault root path: an empty string was returned.")
        End If
        ' For example, on Windows the root "C:\Vault" becomes "C:\Vault\" when
        ' AppendDirectorySeparator is True.
        If Me.AppendDirectorySeparator.Get(context) Then 
            value = (value & System.IO.Path.DirectorySeparatorChar)
        End If
        ' Result is set before UsePath is scheduled, so the output is available with or without a
        ' handler.
        Me.Result.Set(context, value)
        If ((Not (Me.UsePath) Is Nothing)  _
                    AndAlso (Not (Me.UsePath.Handler) Is Nothing)) Then 
            Dim parameters As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
            parameters("RootPath") = value
            context.ScheduleDelegate(Me.UsePath, parameters, AddressOf Me.OnCompleted, Nothing)
            Return
        End If
        Me.OnCompleted(context)
    End Sub
End Class

''' <summary>
''' Unlocks, that is checks in, the resolved file without a message and without first testing
''' IsLocked.
''' </summary>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class CheckIn
    Inherits FileActivity
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Protected Overrides Sub HandleFile(ByVal c As NativeActivityContext, ByVal vaultFile As Global.SolbeLia.SolidWorks.PdmEnterprise.File)
        vaultFile.Unlock
    End Sub
End Class

''' <summary>
''' Reverts the resolved file through the wrapper's Revert, which cancels its checkout.
''' </summary>
<CLSCompliant(False)>
<ActivityGroup("Interact with EPDM")>
Public Class UndoCheckOut
    Inherits FileActivity
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Protected Overrides Sub HandleFile(ByVal c As NativeActivityContext, ByVal vaultFile As Global.SolbeLia.SolidWorks.PdmEnterprise.File)
        vaultFile.Revert
    End Sub
End Class
