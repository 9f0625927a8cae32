' Gives commands that act on a named selection a shared SelectionName, which is reported as
' ObjectName, and requires each subclass to compute EffectiveSelectionName. Two helpers rewrite
' '/'-separated selection paths: ComponentSelectionName for component paths, and
' FeatureSelectionName for paths whose first segment names a feature. Both pass names through the
' inherited GetEffectiveComponentName and GetEffectiveFileName and keep only the file-name part of
' each result.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text

<DataContract>
Public MustInherit Class SelectionCommandInfo
  Inherits DocumentPrefixCommandInfo

  Private _selectionName As String

  <Description("Selection to be made when executing this command.")>
  <Category("Behavior")>
  <DisplayName("Effective selection")>
  Public MustOverride ReadOnly Property EffectiveSelectionName As String

  Protected Sub New()
  End Sub

  Protected Sub New(selectionName As String)
    _selectionName = selectionName
  End Sub

  <DataMember>
  <Description("Selection to be made when executing this command.")>
  <DisplayName("Selection")>
  <Category("Behavior")>
  Public Property SelectionName As String
    Get
      Return _selectionName
    End Get
    Set(value As String)
      _selectionName = value
    End Set
  End Property

  Public Overrides ReadOnly Property ObjectName As String
    Get
      Return SelectionName
    End Get
  End Property

  ''' <summary>
  ''' Returns an empty string for null or empty input and returns input that starts with '@'
  ''' untouched. Otherwise each '/' segment is handled on its own and split at its first '@'. A
  ''' 'Comp@File' segment becomes the effective component name, '@', and the file-name part of the
  ''' effective file name. A segment without '@' becomes the file-name part of its effective
  ''' component name.
  ''' </summary>
  Protected Function ComponentSelectionName(selectionName As String) As String
    Dim builder As New StringBuilder()
    If Not String.IsNullOrEmpty(selectionName) Then
      If selectionName.IndexOf("@"c) = 0 Then
        builder.Append(selectionName)
      Else
        Dim parts As Queue(Of String)
        Dim part As String
        Dim atIndex As Integer
        Dim componentName, fileName As String
        parts = New Queue(Of String)(selectionName.Split("/"c))
        Do
          part = parts.Dequeue()
          atIndex = part.IndexOf("@"c)
          If atIndex > -1 Then
            componentName = part.Substring(0, atIndex)
            builder.Append(GetEffectiveComponentName(componentName))
            builder.Append("@")
            fileName = part.Substring(atIndex + 1)
            builder.Append(Path.GetFileName(GetEffectiveFileName(fileName)))
          Else
            builder.Append(Path.GetFileName(GetEffectiveComponentName(part)))
          End If
          ' The separator is added only while segments remain, so no trailing '/' is produced.
          If parts.Count > 0 Then
            builder.Append("/"c)
          End If
        Loop While parts.Count <> 0
      End If
    End If
    Return builder.ToString()
  End Function

  ''' <summary>
  ''' Reads the first segment as feature@component@file. The feature name is kept verbatim, the
  ''' second piece goes through GetEffectiveComponentName, and the third goes through
  ''' GetEffectiveFileName; pieces beyond the third are not appended. Any further segments are
  ''' rewritten exactly as in ComponentSelectionName.
  ''' </summary>
  Protected Function FeatureSelectionName(selectionName As String) As String
    Dim builder As New StringBuilder()
    If Not String.IsNullOrEmpty(selectionName) Then
      Dim first As String
      Dim firstParts, parts As Queue(Of String)
      Dim part As String
      Dim atIndex As Integer
      Dim componentName, fileName As String
      parts = New Queue(Of String)(selectionName.Split("/"c))
      first = parts.Dequeue()
      firstParts = New Queue(Of String)(first.Split("@"c))
      builder.Append(firstParts.Dequeue())
      If firstParts.Count > 0 Then
        builder.Append("@"c)
        builder.Append(Path.GetFileName(GetEffectiveComponentName(firstParts.Dequeue())))
        If firstParts.Count > 0 Then
          builder.Append("@"c)
          builder.Append(Path.GetFileName(GetEffectiveFileName(firstParts.Dequeue())))
        End If
      End If
      If parts.Count > 0 Then
        builder.Append("/"c)
        Do
          part = parts.Dequeue()
          atIndex = part.IndexOf("@"c)
          If atIndex > -1 Then
            componentName = part.Substring(0, atIndex)
            builder.Append(GetEffectiveComponentName(componentName))
            builder.Append("@")
            fileName = part.Substring(atIndex + 1)
            builder.Append(Path.GetFileName(GetEffectiveFileName(fileName)))
          Else
            builder.Append(Path.GetFileName(GetEffectiveComponentName(part)))
          End If
          If parts.Count > 0 Then
            builder.Append("/"c)
          End If
        Loop While parts.Count <> 0
      End If
    End If
    Return builder.ToString()
  End Function
End Class
