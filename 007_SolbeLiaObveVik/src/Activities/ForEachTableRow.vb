' Enumerates the rows of a profile list, with an empty filter dictionary, and passes each row to
' the UseResult child delegate in turn. Execute validates the list and stores an ID-to-name column
' map and a row enumerator in workflow variables. It then starts UseResults, which reschedules
' itself as the child's completion callback until the rows run out or cancellation is requested.
' TableRowDelegate defines the Value, Row and Index arguments, which FindMatch uses too.
Option Strict On
Option Explicit On

Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.Collections.Generic
Imports System.ComponentModel
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik.Activities

   <ActivityGroup("Lists")>
   <Designer("SolbeLia.ObveVik.Activities.ForEachTableRowDesigner, SolbeLia.ObveVik.Activities")>
   Public Class ForEachTableRow : Inherits ObveVikActivityBase


      #Region "Designer properties"

      <RequiredArgument()>
      <Category("Input")>
      <Description("Id of the list section which should be enumerated.")>
      Public Property QueryListRef As InArgument(Of String)

      <RequiredArgument()>
      <Category("Input")>
      <Description("Id of the column which should be returned.")>
      Public Property QueryListValueColumnRef As InArgument(Of String)

      <Browsable(False)>
      Public Property UseResult As TableRowDelegate

#End Region
      

      ''' <summary>
      ''' Column ID to column name map, used to key each Row by name.
      ''' </summary>
      Private _columnMap As New Variable(Of Dictionary(Of String, String))
      ''' <summary>
      ''' Row enumerator and zero-based counter, carried between UseResult callbacks.
      ''' </summary>
      Private _results As New Variable(Of IEnumerator(Of DataRow))
      Private _index As New Variable(Of Integer)
      Private _parameter As New Variable(Of String)

      ''' <summary>
      ''' Variables used across callbacks have to be registered here for Get and Set to work at run
      ''' time.
      ''' </summary>
      Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
         MyBase.CacheMetadata(metadata)
         metadata.AddImplementationVariable(_results)
         metadata.AddImplementationVariable(_index)
         metadata.AddImplementationVariable(_columnMap)
      End Sub

      Protected Overrides Sub Execute(context As NativeActivityContext)

         If IsCancellationRequested(context) Then
            Return
         End If

         MyBase.Execute(context)

         ' A disabled activity completes without reading the list.
         If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
         End If

         Dim queryListId = Me.QueryListRef.Get(context)
         If String.IsNullOrEmpty(queryListId) Then
            Throw New ArgumentException("QueryListRef is not defined.")
         End If

         Dim obveVikImpl = GetObveVik(context)
         Dim queryList = obveVikImpl.DocumentManagerMode.Application.Profile.Root.Lists.FindChild(Of ListSection)(queryListId)
         If queryList Is Nothing Then
            Throw New InvalidOperationException("Query list is not found.")
         End If

         _columnMap.Set(context, queryList.CreateColumnIdToNameMap())

         ' The filter dictionary stays empty, and unlike FindMatch there is no filter or search
         ' step. The value column, not a query column, is passed to GetList.
         Dim filters As New Dictionary(Of String, String)
         Dim list = obveVikImpl.GetList(Me.QueryListRef.Get(context), Function() filters, QueryListValueColumnRef.Get(context))
         Dim results = New VirtualizingList(Of DataRow)(list)
         _results.Set(context, results.GetEnumerator())
         _index.Set(context, 0)
         ' The first row is fetched synchronously, and later rows follow from UseResult
         ' completions.
         UseResults(context, Nothing, Nothing)


      End Sub

      Protected Sub UseResults(context As NativeActivityContext, instance As ActivityInstance, output As IDictionary(Of String, Object))

         Dim results = _results.Get(context)

         ' MoveNext runs before the handler check, so a missing UseResult is noticed only once a
         ' row exists. An empty list completes through the Else branch.
         If Not IsCancellationRequested(context) And results.MoveNext() Then
            Dim result = results.Current

            If UseResult Is Nothing OrElse UseResult.Handler Is Nothing Then
               ' In the code shown, this is the only path that disposes the enumerator.
               results.Dispose()
               OnCompleted(context)
               Return
            End If

            Dim scheduleinput As New Dictionary(Of String, Object)
            Dim value = result.Fields(QueryListValueColumnRef.Get(context))
            scheduleinput("Value") = value

            Dim map = _columnMap.Get(context)

            Dim row As New Dictionary(Of String, String)
            For Each item In result.Fields
               ' The row's fields are re-keyed from column ID to column name.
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
   ''' The argument names have to match the Value, Row and Index keys used when scheduling in
   ''' FindMatch and ForEachTableRow. Index counts from zero.
   ''' </summary>
   Public Class TableRowDelegate : Inherits ActivityDelegate
      Public Property Value As DelegateInArgument(Of String)
      Public Property Row As DelegateInArgument(Of Dictionary(Of String, String))
      Public Property Index As DelegateInArgument(Of Integer)
   End Class
End Namespace
