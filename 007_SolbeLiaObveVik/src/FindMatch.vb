' Looks up a value in a named list using the text produced by its QueryParameter children. Execute
' pushes a fresh builder that those children append to. OnCompleted pops it and turns the
' collected text into a filter according to Mode. It then asks the ObveVik on the resource stack
' for the list and appends values from QueryListValueColumnRef to the enclosing builder. An empty
' parameter (unless AllowEmptyQueryParameter is set), a missing ObveVik or no matching row appends
' an empty string.
Imports System.Activities.Statements
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Api
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

  <Designer("SolbeLia.ObveVik.Activities.FindMatchDesigner, SolbeLia.ObveVik.Activities")>
  Public Class FindMatch
    Inherits ActivityBase

    ''' <summary>
    ''' Column-to-value filters, rebuilt on each valid completion and handed to the list provider
    ''' through GetListFilter, so the provider gets whatever this field holds when it calls the
    ''' delegate.
    ''' </summary>
    Private _filters As Dictionary(Of String, String)

    Public Property QueryListRef As String
    Public Property QueryListColumnRef As String
    Public Property QueryListValueColumnRef As String
    Public Property Mode As FindMatchMode

    Public Property MultiValueBehaviour As MultiValueBehaviour
    Public Property AllowEmptyQueryParameter As Boolean

#Region "QueryParameter property handling"

    Private _queryParameter As Sequence = New Sequence

    Public ReadOnly Property QueryParameter() As Collection(Of Activity)
      Get
        Return Me._queryParameter.Activities
      End Get
    End Property

#End Region

    Private _stringBuilder As Variable(Of StringBuilderWrapper) = New Variable(Of StringBuilderWrapper)

    Protected Overrides Sub CacheMetadata(ByVal metadata As System.Activities.NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)

      ' Register our child sequence as an implementation detail
      metadata.AddImplementationChild(_queryParameter)

      ' Register our internal variable
      metadata.AddImplementationVariable(_stringBuilder)
    End Sub

    Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)

      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      Dim currentObveVik As Api.ObveVik = resourceStacks.ObveVik.Peek
      If currentObveVik IsNot Nothing Then
        If currentObveVik.CancellationToken.IsCancellationRequested Then
          Return
        End If
      End If

      MyBase.Execute(context)

      ' Create and store implementation of our value:
      Dim sb As StringBuilderWrapper = New StringBuilderWrapper()
      _stringBuilder.Set(context, sb)

      Dim stringBuilders = resourceStacks.StringBuilder
      stringBuilders.Push(sb, Me)

      context.ScheduleActivity(_queryParameter, AddressOf OnCompleted, AddressOf Me.FaultHandler)

    End Sub

    Private Function GetListFilter() As Dictionary(Of String, String)
      Return _filters
    End Function


    Protected Overrides Sub OnCompleted(ByVal context As NativeActivityContext, activity As ActivityInstance)

      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)

      Dim stringBuilders = resourceStacks.StringBuilder
      stringBuilders.Pop(Me)

      Dim currentVariableValue As Api.IVariableSource = resourceStacks.VariableSource.Peek()
      If currentVariableValue Is Nothing Then currentVariableValue = resourceStacks.ObveVik.Peek
      Dim value As StringBuilderWrapper = _stringBuilder.Get(context)

      Dim copy As String = value.Builder.ToString()
      ' Or evaluates both sides; the lookup runs when the text is non-empty or when empty
      ' parameters are allowed.
      Dim valid As Boolean = (Not String.IsNullOrEmpty(copy)) Or Me.AllowEmptyQueryParameter
      Dim result As String = String.Empty
      If valid Then
        Me._filters = New Dictionary(Of String, String)
        Dim searchMode = Api.SearchFilterMode.Equals
        Dim startsWithFilter As String = copy
        ' Only Equals adds a column filter. Every mode also passes the text as StartsWithFilter,
        ' with FilterMode telling the provider how to match it. A mode not listed here keeps
        ' Equals matching.
        If (Me.Mode = FindMatchMode.Equals) Then
          Me._filters.Add(QueryListColumnRef, copy)
          startsWithFilter = copy
        ElseIf Me.Mode = FindMatchMode.Contains Then
          searchMode = Api.SearchFilterMode.Contains
        ElseIf Me.Mode = FindMatchMode.StartsWith Then
          searchMode = Api.SearchFilterMode.StartsWith
        ElseIf Me.Mode = FindMatchMode.EndsWith Then
          searchMode = Api.SearchFilterMode.EndsWith
        End If

        Dim ObveVik = resourceStacks.ObveVik.Peek
        If ObveVik IsNot Nothing Then
          Dim listProvider = ObveVik.GetList(Me.QueryListRef, AddressOf GetListFilter, Me.QueryListColumnRef)
          listProvider.StartsWithFilter = startsWithFilter
          listProvider.FilterMode = searchMode

          Dim list = New VirtualizingList(Of DataRow)(listProvider)

          ' A single row gives its value column whatever MultiValueBehaviour is. With several rows
          ' the setting decides: for values A and B, Delimited gives "A;B", First gives A, and
          ' Empty or any other setting gives an empty string.
          If list.Count = 0 Then
            result = String.Empty
          ElseIf list.Count = 1 Then
            result = list(0).Fields(Me.QueryListValueColumnRef)
          ElseIf Me.MultiValueBehaviour = SolbeLia.ObveVik.MultiValueBehaviour.Empty Then
            result = String.Empty
          ElseIf Me.MultiValueBehaviour = SolbeLia.ObveVik.MultiValueBehaviour.Delimited Then
            For i = 0 To list.Count - 1
              result += list(i).Fields(Me.QueryListValueColumnRef)
              If i < list.Count - 1 Then result += ";"
            Next
          ElseIf Me.MultiValueBehaviour = SolbeLia.ObveVik.MultiValueBehaviour.First Then
            result = list(0).Fields(Me.QueryListValueColumnRef)
          End If
        End If
      End If


      ' The builder was popped earlier, so this Peek returns the enclosing builder; an empty
      ' result is still appended.
      Dim builder = stringBuilders.Peek
      If builder IsNot Nothing Then

        builder.Append(result)
      End If

      _stringBuilder.Set(context, Nothing)
      value.Dispose()

      MyBase.OnCompleted(context, activity)
    End Sub
  End Class
End Namespace
