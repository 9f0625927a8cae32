' Runs a vault search as a workflow activity. Each input argument is copied onto a
' SolidWorks.PdmEnterprise.Search for the connected vault, and the search executes once. The
' result goes to Results and, if a UseResults handler is attached, to that handler as its "Value".
' OnCompleted then runs as the handler's callback or directly. A pending cancellation or a missing
' vault ends Execute before any search is built.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api


<CLSCompliant(False), ActivityGroup("Interact with EPDM")>
Public Class Searchc
    Inherits VaultActivity

    <Description("Search pattern to use in searching.")>
    <Category("Input")>
    Public Property SearchPattern As InArgument(Of String) = New InArgument(Of String)(New VisualBasicValue(Of String)())

    <Category("Input")>
    <Description("Variables whose values should be searched.")>
    Public Property SearchVariables As InArgument(Of Dictionary(Of Object, Object))

    ''' <summary>
    ''' With the flag defaults, an unchanged activity returns files of both lock states but no
    ''' folders, searching subfolders from the start folder.
    ''' </summary>
    <Category("Behavior")>
    <Description("If set to True, includes Files in search results.")>
    Public Property IncludeFiles As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("True"))

    <Description("If set to True, includes Folders in search results.")>
    <Category("Behavior")>
    Public Property IncludeFolders As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("False"))

    <Category("Behavior")>
    <Description("If set to True, includes locked files in search results.")>
    Public Property LockedFiles As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("True"))

    <Category("Behavior")>
    <Description("If set to True, includes unlocked files in search results.")>
    Public Property UnlockedFiles As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("True"))

    <Category("Behavior")>
    <Description("If set to True, searches subdirectories recursively.")>
    Public Property Recursive As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("True"))

    ''' <summary>
    ''' Defaults to 0, but RequiredArgument makes workflow validation demand that this argument be
    ''' bound.
    ''' </summary>
    <Category("Input")>
    <RequiredArgument>
    <Description("Id of root folder where to start the search.")>
    Public Property StartFolderId As InArgument(Of Integer) = New InArgument(Of Integer)(New VisualBasicValue(Of Integer)("0"))

    <Description("Id of workflow state to be searched.")>
    <Category("Input")>
    Public Property StateId As InArgument(Of Integer) = New InArgument(Of Integer)(New VisualBasicValue(Of Integer)("0"))

    <Description("Version comment to be searched.")>
    <Category("Input")>
    Public Property VersionComment As InArgument(Of String) = New InArgument(Of String)(New VisualBasicValue(Of String)())

    <Category("Input")>
    <Description("If set to True, includes historic states in search.")>
    Public Property HistoricStates As InArgument(Of Boolean) = New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("False"))

    <Description("Returns the search result.")>
    <Category("Output")>
    Public Property Results As OutArgument(Of IEnumerable(Of IEpdmSearchResult))
    
    ''' <summary>
    ''' Hidden from the property grid. When it has a Handler, Execute schedules it with the search
    ''' result; otherwise it is skipped.
    ''' </summary>
    <Browsable(False)>
    Public Property UseResults As UseValue(Of IEnumerable(Of IEpdmSearchResult))
    
    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim cw = GetObveVik(context)
        ' This check comes before MyBase.Execute, so a cancelled run does nothing, sets no Results
        ' and never calls OnCompleted.
        If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then Return

        MyBase.Execute(context)
        
        Dim vault = GetVaultConnection(context)
        ' Without a vault connection the activity stops here, leaving Results unset and
        ' OnCompleted uncalled.
        If vault Is Nothing Then Return

        Dim search = New SolidWorks.PdmEnterprise.Search(vault.Vault)

        ' Each option is copied without checks, so the argument defaults above become the search's
        ' defaults.
        search.HistoricStates = HistoricStates.Get(context)
        search.IncludeFiles = IncludeFiles.Get(context)
        search.IncludeFolders = IncludeFolders.Get(context)
        search.LockedFiles = LockedFiles.Get(context)
        search.UnlockedFiles = UnlockedFiles.Get(context)
        search.Recursive = Recursive.Get(context)
        search.SearchPattern = SearchPattern.Get(context)
        search.StateId = StateId.Get(context)
        search.VersionComment = VersionComment.Get(context)
        search.StartFolderId = StartFolderId.Get(context)
        search.Variables = SearchVariables.Get(context)

        ' The search runs synchronously inside Execute.
        Dim result = search.Execute()
        
        Results.Set(context, DirectCast(result, IEnumerable(Of IEpdmSearchResult)))

        If UseResults IsNot Nothing AndAlso UseResults.Handler IsNot Nothing Then
            ' The key "Value" must match the delegate's argument name. OnCompleted is the callback
            ' that runs once the handler finishes.
            context.ScheduleDelegate(UseResults,
                New Dictionary(Of String, Object) From {
                    {"Value", result}
                }, AddressOf OnCompleted, Nothing)
        Else
            ' With no handler, completion happens at once within the same Execute call.
            OnCompleted(context)
        End If
    End Sub
End Class
