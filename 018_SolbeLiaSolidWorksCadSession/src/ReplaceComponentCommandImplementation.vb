' Replaces a named component in the active assembly with another file, and defines the exception
' raised when that fails. Execute checks that an assembly is active and qualifies and selects the
' component. It then calls AssemblyDoc.ReplaceComponents with the path from EffectiveFileName. The
' exception carries both the selection name and the file name through serialization.
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.SolidWorks.CadSession
  Public Class ReplaceComponentCommandImplementation
    Inherits ModelingCommandImplementation(Of Interfaces.Cad.ReplaceComponentCommand)

    Friend Sub New(info As Interfaces.Cad.ReplaceComponentCommand, context As DocumentContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' A rooted EffectiveComponentFileName is returned unchanged; a relative one is joined to the
    ''' source root directory, e.g. C:\Proj with parts\b.sldprt gives C:\Proj\parts\b.sldprt, and
    ''' then passed through DocumentPrefixCommand.ToAbsolutePath.
    ''' </summary>
    Public ReadOnly Property EffectiveFileName As String
      Get
        Dim path As String
        Dim paths As New List(Of String)
        Dim cf = Command.EffectiveComponentFileName
        If IO.Path.IsPathRooted(cf) Then
          path = cf
        Else
          paths.Add(Command.SourceInfo.RootDirectoryName)
          paths.Add(Command.EffectiveComponentFileName)
          path = DocumentPrefixCommand.ToAbsolutePath(String.Join(IO.Path.DirectorySeparatorChar, paths))
        End If
        Return path
      End Get
    End Property

    ''' <summary>
    ''' Selects the component named by the command in the active assembly and replaces it, or all its
    ''' instances, with the new component file.
    ''' </summary>
    Public Overrides Sub Execute(token As System.Threading.CancellationToken)
      Dim document As Global.SolidWorks.Interop.sldworks.ModelDoc2 = GetActiveModel()
      If document Is Nothing Then
        Throw New NoActiveDocumentException()
      End If
      If document.GetType <> CInt(Global.SolidWorks.Interop.swconst.swDocumentTypes_e.swDocASSEMBLY) Then
        Throw New InvalidDocumentTypeException("Failed to replace component: active document is not assembly document.")
      End If
      Dim selectionName As String = Command.EffectiveSelectionName
      ' A name without "@" gets the assembly title without its extension appended, e.g. Bolt-1 in
      ' Frame.SLDASM becomes Bolt-1@Frame.
      If InStr(selectionName, "@") = 0 Then
        selectionName += "@" + IO.Path.GetFileNameWithoutExtension(document.GetTitle())
      End If
      If Not SelectById(document, selectionName, "COMPONENT") Then
        Throw New SelectionFailedException("Failed to replace component: selection failed: " & selectionName, selectionName)
      End If
      ' Selection-only mode returns here with the component left selected and nothing replaced.
      If Command.DoSelectionOnly Then Return
      Dim componentFileName As String = EffectiveFileName
      ' An empty configuration name is passed, while ReplaceAllInstances and ReAttachMates come
      ' straight from the command.
      If Not CType(document, Global.SolidWorks.Interop.sldworks.AssemblyDoc).ReplaceComponents(componentFileName, String.Empty, Command.ReplaceAllInstances, Command.ReAttachMates) Then
        Throw New ReplacingComponentFailedException("Failed to replace component " & selectionName & " with " & componentFileName, selectionName, componentFileName)
      End If
    End Sub

  End Class


  <Serializable>
  Public Class ReplacingComponentFailedException
    Inherits SelectionException


    ''' <summary>
    ''' Set by both constructors; the serialization constructor reads it back under the same
    ''' "ComponentFileName" key that GetObjectData writes, so the two keys must stay equal.
    ''' </summary>
    Dim _componentFileName As String

    Sub New(message As String, selectionName As String, componentFileName As String)
      MyBase.New(message, selectionName)
      _componentFileName = componentFileName
    End Sub

    ''' <summary>
    ''' Generates a serializable exception.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
      _componentFileName = info.GetString("ComponentFileName")
    End Sub

    Public ReadOnly Property ComponentFileName As String
      Get
        Return _componentFileName
      End Get
    End Property

    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
      MyBase.GetObjectData(info, context)
      info.AddValue("ComponentFileName", _componentFileName)
    End Sub
  End Class
End Namespace
