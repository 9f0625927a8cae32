' Workflow activities for walking the file system and for reading and adding entries in an item
' table. Each Execute returns early on a pending cancellation, then runs the base Execute, and
' finishes at once when IsEnabled is False. UsingDirectory hands a DirectoryInfo to its body.
' GetFiles and GetDirectories share GetFilesBase, which takes a snapshot of the matches and keeps
' an enumerator in an implementation variable. It schedules the subclass's delegate once per item,
' re-entering EnumerateNext as each body completes, until the items run out, cancellation is seen
' or the body sets ExitEnumerator. GetItem lets an optional ComposeId body build the id in a
' shared builder, then looks the item up and passes it to UseItem.
Imports System.Activities
Imports System.ComponentModel
Imports System.IO

Namespace SolbeLia.ObveVik.Activities

    <Api.ActivityGroup("File IO")>
    Public Class UsingDirectory
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Path that becomes a DirectoryInfo when Execute schedules the body; constructing the
        ''' DirectoryInfo does not check that the directory exists.
        ''' </summary>
        <RequiredArgument, Category(ArgumentCategories.Input), Description("")> _
        Public Property DirectoryName As InArgument(Of String)

        ''' <summary>
        ''' Body that receives the DirectoryInfo; when it or its Handler is missing, Execute simply
        ''' completes.
        ''' </summary>
        <Browsable(False)>
        Public Property UseDirectory As DirectoryInfoDelegate

#Region " Execute "

        Protected Overrides Sub Execute(context As NativeActivityContext)

            '
            ' Check if cancelation pending
            '
            Dim obveVik As ObveVikImplementation = MyBase.GetObveVik(context)
            ' On cancellation this returns without calling OnCompleted, unlike the disabled path
            ' below.
            If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
                '
                ' Cancelation pending
                '
                Return
            End If

            MyBase.Execute(context)

            If Not MyBase.IsEnabled.Get(context) Then
                ' Complete execution
                MyBase.OnCompleted(context)
                Return
            End If

            ' The arguments dictionary is keyed through NameOf by the delegate's property name,
            ' which is how the runtime binds the value to the DelegateInArgument, so renaming the
            ' property keeps the key in step.
            If UseDirectory IsNot Nothing AndAlso UseDirectory.Handler IsNot Nothing Then
                '
                ' Schedule delegate if defined
                '
                Dim arguments As New Dictionary(Of String, Object) From {{
                    NameOf(UseDirectory.DirectoryInfo), New DirectoryInfo(DirectoryName.Get(context))}}
                ' OnCompleted is the completion callback, so this activity ends only after the
                ' body has finished.
                context.ScheduleDelegate(UseDirectory, arguments, AddressOf OnCompleted)

            Else
                ' Complete execution
                MyBase.OnCompleted(context)

            End If

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Shared enumeration loop for GetFiles and GetDirectories: subclasses supply the item source
    ''' and how one item is handed to their body, and EnumerateNext drives the loop through
    ''' completion callbacks rather than a blocking loop.
    ''' </summary>
    Public MustInherit Class GetFilesBase(Of T As FileSystemInfo)
        Inherits ObveVikActivityBase

        Protected MustOverride Function GetEnumerator(context As NativeActivityContext) _
            As Generic.IEnumerator(Of T)

        Protected MustOverride Sub ScheduleDelegate(context As NativeActivityContext, info As T)

        ''' <summary>
        ''' The default is a Visual Basic expression named DirectoryInfo, so when nothing is bound
        ''' it resolves a variable or delegate argument of that name that is in scope.
        ''' </summary>
        <RequiredArgument, Category("Input"),
        Description("DirectoryInfo describing directory whose files to get.")>
        Public Property DirectoryInfo As New InArgument(Of DirectoryInfo)(New Microsoft.VisualBasic.Activities.VisualBasicValue(Of DirectoryInfo)("DirectoryInfo"))

        <RequiredArgument, Category("Input"),
        Description("Search pattern describing which files to get.")>
        Public Property SearchPattern As InArgument(Of String)

        ''' <summary>
        ''' Defaults to TopDirectoryOnly; AllDirectories makes the snapshot include matches from
        ''' every subdirectory.
        ''' </summary>
        <Category("Input"),
        Description("SearchOption describing whether or not to traverse subdirectories.")>
        Public Property SearchOption As New InArgument(Of SearchOption)(New System.Activities.Expressions.Literal(Of SearchOption)(System.IO.SearchOption.TopDirectoryOnly))

        ''' <summary>
        ''' Holds the enumerator between callbacks; the boxed List enumerator keeps its position
        ''' across MoveNext calls because the variable holds the same object.
        ''' </summary>
        Private _infos As New Variable(Of Generic.IEnumerator(Of T))

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)

            MyBase.CacheMetadata(metadata)
            ' Registered as an implementation variable so only this activity's own code sees it
            ' and every instance gets its own value.
            metadata.AddImplementationVariable(_infos)

        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim obveVik As ObveVikImplementation = MyBase.GetObveVik(context)
            If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)
            If Not MyBase.IsEnabled.Get(context) Then
                ' Complete execution
                MyBase.OnCompleted(context)
                Return
            End If

            ' Both inputs are checked before any disk access; an empty pattern or a missing
            ' directory fails the activity with ArgumentException.
            If String.IsNullOrEmpty(Me.SearchPattern.Get(context)) Then
                Throw New ArgumentException("Search pattern is not defined.")
            End If

            If Me.DirectoryInfo.Get(context) Is Nothing Then
                Throw New ArgumentException("DirectoryInfo is not defined.")
            End If

            ' The whole match list is read here, so files created or deleted while the bodies run
            ' do not change which items are visited.
            _infos.Set(context, Me.GetEnumerator(context))
            ' Null instance and output mark the first pass, so no exit flag is read.
            Me.EnumerateNext(context, Nothing, Nothing)

        End Sub

        ''' <summary>
        ''' Serves both as the first step and as the completion callback after each body run; each
        ''' call either schedules the next item or completes the activity.
        ''' </summary>
        Protected Sub EnumerateNext(context As NativeActivityContext,
                                    instance As ActivityInstance,
                                    output As IDictionary(Of String, Object))

            Dim obveVik As ObveVikImplementation = MyBase.GetObveVik(context)
            Dim infos As Generic.IEnumerator(Of T) = _infos.Get(context)
            Dim exitEnumerator As Boolean?
            If output IsNot Nothing Then
                ' The body's output dictionary is keyed by the delegate's property names, so this
                ' read relies on the enumerator delegates declaring ExitEnumerator.
                exitEnumerator = CType(output("ExitEnumerator"), Boolean?)
            End If

            ' Null or False carries on; for example, a body that sets True on the third file ends
            ' the activity without looking at a fourth.
            If exitEnumerator.HasValue AndAlso exitEnumerator.Value Then
                ' exit requested by delegate
                MyBase.OnCompleted(context)
                Return
            End If

            ' An item is scheduled only while no cancellation is requested and the enumerator
            ' still has one; an empty match list completes at the first call.
            If Not obveVik.IsCancellationRequested And infos.MoveNext() Then
                Me.ScheduleDelegate(context, infos.Current)
                Return
            End If

            ' finish activity
            MyBase.OnCompleted(context)

        End Sub

    End Class

    <Api.ActivityGroup("File IO")>
    Public Class GetFiles
        Inherits GetFilesBase(Of FileInfo)

        <Browsable(False)>
        Public Property ForEachFile As FileInfoEnumeratorDelegate

        Protected Overrides Function GetEnumerator(context As NativeActivityContext) _
            As Generic.IEnumerator(Of FileInfo)

            Dim item As DirectoryInfo = MyBase.DirectoryInfo.Get(context)
            Dim pattern As String = MyBase.SearchPattern.Get(context)
            Dim options As SearchOption = MyBase.SearchOption.Get(context)
            ' A missing or unreadable directory makes GetFiles throw here, during Execute, before
            ' any body runs.
            Return item.GetFiles(pattern, options).ToList.GetEnumerator

        End Function

        Protected Overrides Sub ScheduleDelegate(context As NativeActivityContext, info As FileInfo)

            ' Without a body there is nothing to run per item, so the activity completes on the
            ' first match instead of walking the rest.
            If ForEachFile IsNot Nothing AndAlso ForEachFile.Handler IsNot Nothing Then
                ' schedule dealegate
                Dim arguments As New Dictionary(Of String, Object) From {{
                    NameOf(ForEachFile.FileInfo), info
                }}
                ' Passing EnumerateNext as the completion callback is what advances to the next
                ' file.
                context.ScheduleDelegate(ForEachFile, arguments, AddressOf Me.EnumerateNext)
            Else
                ' finish activity
                MyBase.OnCompleted(context)
            End If

        End Sub

    End Class

    <Api.ActivityGroup("File IO")>
    Public Class GetDirectories
        Inherits GetFilesBase(Of DirectoryInfo)

        ''' <summary>
        ''' Parameters: <see cref="System.IO.DirectoryInfo"/>
        ''' Return value <see cref="Boolean"/> Use True to exit enumeration
        ''' </summary>

        <Browsable(False)>
        Public Property ForEachFile As DirectoryInfoEnumeratorDelegate

        Protected Overrides Function GetEnumerator(context As NativeActivityContext) _
            As Generic.IEnumerator(Of DirectoryInfo)
            Dim directory As DirectoryInfo = MyBase.DirectoryInfo.Get(context)
            Dim pattern As String = MyBase.SearchPattern.Get(context)
            Dim options As SearchOption = MyBase.SearchOption.Get(context)
            Return directory.GetDirectories(pattern, options).ToList.GetEnumerator

        End Function

        Protected Overrides Sub ScheduleDelegate(context As NativeActivityContext, info As DirectoryInfo)

            ' Same rule as GetFiles: with no body, the first match completes the activity.
            If ForEachFile IsNot Nothing AndAlso ForEachFile.Handler IsNot Nothing Then
                ' schedule dealegate
                Dim arguments As New Dictionary(Of String, Object) From {{
                    "DirectoryInfo", info
                }}
                ' The literal key DirectoryInfo has to match the delegate's property name for the
                ' argument to bind.
                context.ScheduleDelegate(ForEachFile, arguments, AddressOf Me.EnumerateNext)
            Else
                ' finish activity
                MyBase.OnCompleted(context)
            End If

        End Sub

    End Class

    <Api.ActivityGroup("Table Items")>
    Public Class AddItem
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Defines the item table in which Item should be stored.
        ''' </summary>
        ''' <remarks>Default is current item table.</remarks>
        <Category("Input"),
        Description("Item table into which the new item should be added.")>
        Public Property ItemTable As InArgument(Of Api.IItemTable)

        <RequiredArgument, Category("Input"),
        Description("Item which should be added into the item table.")>
        Public Property Item As InArgument(Of Api.IItem)

        <Category("Behavior"),
        Description("If set to False, does not create visible row in the item table.")>
        Public Property CreateTableRow As New InArgument(Of Boolean)(New System.Activities.Expressions.Literal(Of Boolean)(True))

        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim obveVik As ObveVikImplementation = MyBase.GetObveVik(context)
            If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)
            If Not MyBase.IsEnabled.Get(context) Then
                ' Complete execution
                MyBase.OnCompleted(context)
                Return
            End If

            ' With no ItemTable bound, the current item table of the running ObveVik instance is
            ' used.
            Dim table As ItemGridPresenter = Me.ItemTable.Get(context)
            If table Is Nothing Then
                table = obveVik.CurrentItemTable
            End If

            Dim newItem As Item = Me.Item.Get(context)
            If newItem Is Nothing Then
                Throw New ArgumentException("Item is not defined.")
            End If

            ' Adding is keyed by Id: when the table already holds an item with the same Id,
            ' nothing changes and the activity still completes normally.
            Dim existingItem As Item = table.GetItem(newItem.Id)
            If existingItem Is Nothing Then
                table.CreateItem(newItem)
            End If

            MyBase.OnCompleted(context)

        End Sub

    End Class


    <Api.ActivityGroup("Table Items")>
    Public Class GetItem
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Defines the item table from which the item should be read.
        ''' </summary>
        ''' <remarks>Default is current item table.</remarks>
        <Category("Input"),
        Description("Item table from which the new item should be get.")>
        Public Property ItemTable As InArgument(Of Api.IItemTable)

        <Category("Input"),
        Description("Id of the item which should be get.")>
        Public Property ItemId As InArgument(Of String)

        <Browsable(False)>
        Public Property ComposeId As StringBuilderDelegate

        <Browsable(False)>
        Public Property UseItem As UsingItemDelegate

        <Category("Output"),
        Description("Returns the item if found.")>
        Public Property Result As OutArgument(Of Api.IItem)

        ''' <summary>
        ''' Keeps the builder between Execute and OnIdCompleted, because the ComposeId body runs in
        ''' between and works on this same instance.
        ''' </summary>
        Protected ReadOnly Property ItemIdBuilder As New Variable(Of Api.IStringBuilder)

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)

            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(Me.ItemIdBuilder)
            ' Validation requires at least one id source; an ItemId argument without an expression
            ' counts as missing.
            If (Me.ItemId Is Nothing OrElse Me.ItemId.Expression Is Nothing) And
               (Me.ComposeId Is Nothing OrElse Me.ComposeId.Handler Is Nothing) Then
                metadata.AddValidationError("Please define either ItemId property or ComposeId activity.")
            End If

        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)

            MyBase.Execute(context)

            If Not MyBase.IsEnabled.Get(context) Then
                MyBase.OnCompleted(context)
                Return
            End If

            ' Here cancellation completes the activity instead of returning without completion.
            If MyBase.IsCancellationRequested(context) Then
                MyBase.OnCompleted(context)
                Return
            End If

            ' A missing ItemId seeds the builder with Nothing so ComposeId can build the whole id;
            ' when both are set, ComposeId starts from the ItemId value.
            Dim id As String = If(Me.ItemId Is Nothing, Nothing, Me.ItemId.Get(context))
            Dim idBuilder As New Api.StringBuilder(id)
            Me.ItemIdBuilder.Set(context, idBuilder)

            If Me.ComposeId IsNot Nothing AndAlso Me.ComposeId.Handler IsNot Nothing Then
                Dim parameters As New Dictionary(Of String, Object)
                parameters.Add(NameOf(Me.ComposeId.StringBuilder), idBuilder)
                context.ScheduleDelegate(Me.ComposeId, parameters, AddressOf Me.OnIdCompleted)
            Else
                ' Called directly with null instance and output so both paths share the lookup.
                Me.OnIdCompleted(context, Nothing, Nothing)
            End If

        End Sub

        Protected Overridable Sub OnIdCompleted(context As NativeActivityContext,
                                                activity As ActivityInstance,
                                                output As IDictionary(Of String, Object))

            Dim id As String = Me.ItemIdBuilder.Get(context).ToString
            ' The empty check comes before the cancellation check, so an empty id throws even when
            ' cancellation is pending.
            If String.IsNullOrEmpty(id) Then
                Throw New InvalidOperationException("Failed to get item: item id is empty string.")
            End If

            If MyBase.IsCancellationRequested(context) Then
                MyBase.OnCompleted(context)
                Return
            End If

            Dim obveVik As ObveVikImplementation = MyBase.GetObveVik(context)
            Dim table As ItemGridPresenter = Me.ItemTable.Get(context)

            If table Is Nothing Then
                table = obveVik.CurrentItemTable
            End If

            Dim foundItem As Item = table.GetItem(id)
            ' A missing item is not an error: Result is cleared and UseItem is skipped.
            If foundItem Is Nothing Then
                '   Item was not found 
                Me.Result.Set(context, Nothing)
                MyBase.OnCompleted(context)
                Return
            End If

            '   Set the result
            Me.Result.Set(context, foundItem)
            ' Result is set before UseItem runs, so it holds the item even when no body is
            ' attached.
            If Me.UseItem Is Nothing OrElse Me.UseItem.Handler Is Nothing Then
                '   UseItem action is not defined
                MyBase.OnCompleted(context)
                Return
            End If

            '   Schedule UseItem deelgate
            Dim parameters As New Dictionary(Of String, Object)
            parameters.Add(NameOf(Me.UseItem.Item), foundItem)
            ' The activity completes only when the UseItem body finishes.
            context.ScheduleDelegate(Me.UseItem, parameters, AddressOf Me.OnCompleted)

        End Sub

    End Class


End Namespace
