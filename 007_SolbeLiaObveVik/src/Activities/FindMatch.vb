' Searches a profile list for rows that match a composed value and passes each matching row to a
' child delegate, one at a time. Execution is a chain of workflow callbacks. Execute lets
' ComposeValueToFind edit the search text, OnValueComposed resolves the list and lets
' UpdateListFilters fill a filter dictionary, OnFiltersUpdated builds the filtered and searched
' list, and UseResults walks its rows. The composer and filter children run only when their
' delegates have handlers. State passes between the callbacks only through the workflow variables
' registered in CacheMetadata.
Option Strict On
Option Explicit On

Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports SolbeLia.Library.Common
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik.Activities

   <ActivityGroup("Lists")>
   <Designer("SolbeLia.ObveVik.Activities.FindMatchDesigner, SolbeLia.ObveVik.Activities")>
   Public Class FindMatch : Inherits ObveVikActivityBase

#Region "Designer properties"
      <RequiredArgument()>
      <Category("Input")>
      <Description("ID of the list section from which the value should be searched.")>
      Public Property QueryListRef As InArgument(Of String)

      <RequiredArgument()>
      <Category("Input")>
      <Description("ID of the column from which the value should be searched.")>
      Public Property QueryListColumnRef As InArgument(Of String)

      <RequiredArgument()>
      <Category("Input")>
      <Description("ID of the list section from which the value should be returned.")>
      Public Property QueryListValueColumnRef As InArgument(Of String)

      ''' <summary>
      ''' Selects how the value is matched against QueryListColumnRef. MatchFull also adds a filter
      ''' entry for that column with the value and keeps the default starts-with word mode.
      ''' </summary>
      <Category("Behavior")>
      <Description("Defines how the FindMatch activity should behave.")>
      Public Property Mode As FindMatchMode

      <Category("Behavior")>
      <Description("If set to True, allows empty value to be used as query parameter.")>
      Public Property AllowEmptyQueryParameter As InArgument(Of Boolean)

      <Category("Input")>
      <Description("Value to find in the referenced list.")>
      Public Property ValueToFind As InArgument(Of String)

      <Browsable(False)>
      Public Property UseResult As TableRowDelegate

      <Browsable(False)>
      Public Property ComposeValueToFind As StringBuilderDelegate

      <Browsable(False)>
      Public Property UpdateListFilters As UpdateListFiltersDelegate
#End Region


      ''' <summary>
      ''' Holds the dictionary keyed by column name while UpdateListFilters runs, then a copy
      ''' re-keyed by column ID.
      ''' </summary>
      Private _filters As New Variable(Of Dictionary(Of String, String))
      ''' <summary>
      ''' Column ID to column name map, used to key the Row passed to UseResult by name.
      ''' </summary>
      Private _columnMap As New Variable(Of Dictionary(Of String, String))
      Private _valueBuilder As New Variable(Of Api.IStringBuilder)
      ''' <summary>
      ''' Row enumerator and zero-based row counter, carried across successive UseResult callbacks.
      ''' </summary>
      Private _results As New Variable(Of IEnumerator(Of DataRow))
      Private _index As New Variable(Of Integer)
      Private _parameter As New Variable(Of String)

      ''' <summary>
      ''' Each variable read or written in the callbacks has to be registered here for Get and Set
      ''' to work at run time.
      ''' </summary>
      Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
         MyBase.CacheMetadata(metadata)
         metadata.AddImplementationVariable(_results)
         metadata.AddImplementationVariable(_index)
         metadata.AddImplementationVariable(_columnMap)
         metadata.AddImplementationVariable(_valueBuilder)
         metadata.AddImplementationVariable(_filters)
      End Sub

      Protected Overrides Sub Execute(context As NativeActivityContext)
         ' The builder is stored before scheduling so that OnValueComposed reads the text as the
         ' child left it. The child gets that same builder under the key StringBuilder.
         If ComposeValueToFind IsNot Nothing AndAlso ComposeValueToFind.Handler IsNot Nothing

            Dim scheduleinput As New Dictionary(Of String, Object)

            Dim builder = New ObveVik.Activities.Api.StringBuilder(ValueToFind.Get(context))
            scheduleinput("StringBuilder") = builder
            _valueBuilder.Set(context, builder)
            context.ScheduleDelegate(ComposeValueToFind, scheduleinput, AddressOf OnValueComposed)
         Else
            ' Without a composer, the raw ValueToFind is the search text and the chain continues
            ' synchronously.
            _valueBuilder.Set(context, New ObveVik.Activities.Api.StringBuilder(ValueToFind.Get(context)))
            OnValueComposed(context, Nothing, Nothing)
         End If
      End Sub

      Private Sub OnValueComposed(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
         ' Cancellation can arrive while the composer runs, and returning here stops the chain
         ' before any list work.
         If IsCancellationRequested(context) Then
            Return
         End If

         MyBase.Execute(context)

         ' A disabled activity completes without touching the list.
         If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
         End If

         Dim queryListId = Me.QueryListRef.Get(context)
         If String.IsNullOrEmpty(queryListId) Then
            Throw New ArgumentException("QueryListRef is not defined.")
         End If

         ' This lookup validates the ID and supplies the ID-to-name map. OnFiltersUpdated looks
         ' the list up again by the same ID.
         Dim queryList = GetObveVik(context).DocumentManagerMode.Application.Profile.Root.Lists.FindChild(Of ListSection)(queryListId)
         If queryList Is Nothing Then
            Throw New InvalidOperationException("Query list is not found.")
         End If

         _columnMap.Set(context, queryList.CreateColumnIdToNameMap())

         ' The child fills this empty dictionary in place, keyed by column names.
         Dim filters As New Dictionary(Of String, String)
         _filters.Set(context, filters)

         If UpdateListFilters Is Nothing OrElse UpdateListFilters.Handler Is Nothing Then
            OnFiltersUpdated(context, Nothing, Nothing)
            Return
         End If

         ' The key has to match the ListFilters property of UpdateListFiltersDelegate.
         Dim scheduleinput As New Dictionary(Of String, Object) From {
            {"ListFilters", filters}
         }
         context.ScheduleDelegate(UpdateListFilters, scheduleinput, AddressOf OnFiltersUpdated)
      End Sub

      Public Sub OnFiltersUpdated(context As NativeActivityContext, instance As ActivityInstance, output As IDictionary(Of String, Object))

         Dim value = _valueBuilder.Get(context).ToString()
         Dim filters = _filters.Get(context)

         Dim obveVikImpl = GetObveVik(context)
         Dim map = obveVikImpl.DocumentManagerMode.Application.Profile.Root.Lists.FindChild(Of ListSection)(QueryListRef.Get(context)).CreateColumnNameToIdMap()
         Dim remap = New Dictionary(Of String, String)
         ' Converts filter keys from column names to IDs, and a name missing from the map throws.
         ' Example: {Name: Smith} with Name mapped to c1 becomes {c1: Smith}.
         For Each entry In filters
            Dim id = map(entry.Key)
            remap(id) = entry.Value
         Next
         _filters.Set(context, remap)

         ' The filter callback reads _filters when it is invoked instead of capturing a snapshot,
         ' so it returns the remap dictionary, including any entry added below.
         Dim list = obveVikImpl.GetList(QueryListRef.Get(context), Function() _filters.Get(context), QueryListColumnRef.Get(context))
         Dim filterMode As SearchFilterMode = SearchFilterMode.StartsWithWord
         Dim word = value
         ' In every mode the search word is the composed value, and only the filter mode differs.
         ' MatchFull also pins the query column to the value. Add throws if the filters already
         ' hold that column ID.
         If Me.Mode = FindMatchMode.MatchFull Then
            remap.Add(QueryListColumnRef.Get(context), value)
            word = value
         ElseIf Me.Mode = FindMatchMode.MatchPrefix Then
            filterMode = SearchFilterMode.StartsWithWord
         ElseIf Me.Mode = FindMatchMode.MatchInfix Then
            filterMode = SearchFilterMode.ContainsWord
         ElseIf Me.Mode = FindMatchMode.MatchSuffix Then
            filterMode = SearchFilterMode.EndsWithWord
         End If

         list.StartsWithFilter = word
         list.FilterMode = filterMode

         Dim results = New VirtualizingList(Of DataRow)(list)
         _results.Set(context, results.GetEnumerator())
         _index.Set(context, 0)
         ' With no consumer there is no per-row work, so the list is never enumerated.
         If UseResult Is Nothing OrElse UseResult.Handler Is Nothing Then
            OnCompleted(context)
            Return
         End If
         UseResults(context, Nothing, Nothing)
      End Sub

      ''' <summary>
      ''' Runs once per row. It schedules UseResult with itself as the completion callback, so the
      ''' next row is fetched only after the child finishes. Example: three rows give calls with
      ''' Index 0, 1 and 2, and a fourth call finds MoveNext false and completes.
      ''' </summary>
      Protected Sub UseResults(context As NativeActivityContext, instance As ActivityInstance, output As IDictionary(Of String, Object))

         Dim results = _results.Get(context)

         ' Because And does not short-circuit, MoveNext is evaluated even when cancellation is
         ' requested.
         If Not IsCancellationRequested(context) And results.MoveNext() Then
            Dim result = results.Current
            Dim scheduleinput As New Dictionary(Of String, Object)
            ' Value is the row's field for the ID in QueryListValueColumnRef. Row repeats all
            ' fields keyed by column name through the ID-to-name map.
            Dim value = result.Fields(QueryListValueColumnRef.Get(context))
            scheduleinput("Value") = value

            Dim map = _columnMap.Get(context)

            Dim row As New Dictionary(Of String, String)
            For Each item In result.Fields
               row(map(item.Key)) = item.Value
            Next
            scheduleinput("Row") = row

            Dim index = _index.Get(context)
            scheduleinput("Index") = index
            _index.Set(context, index + 1)

            context.ScheduleDelegate(UseResult, scheduleinput, AddressOf Me.UseResults)
         Else
            OnCompleted(context)
         End If
      End Sub

   End Class

   ''' <summary>
   ''' Child delegate that receives the filter dictionary by reference and adds column-name keys to
   ''' it.
   ''' </summary>
   Public Class UpdateListFiltersDelegate : Inherits ActivityDelegate
      Public Property ListFilters As DelegateInArgument(Of Dictionary(Of String, String))
   End Class
End Namespace
