Imports System.Runtime.Serialization
Imports System.ComponentModel

<DataContract()>
<KnownType(GetType(RunCommand))>
<KnownType(GetType(DocumentPrefixCommand))>
<KnownType(GetType(DocumentCommand))>
<KnownType(GetType(OpenDocumentCommand))>
<KnownType(GetType(CloseDocumentCommand))>
<KnownType(GetType(SaveDocumentAsCommand))>
<KnownType(GetType(ModelingCommand))>
<KnownType(GetType(RebuildCommand))>
<KnownType(GetType(DimensionCommand))>
<KnownType(GetType(SelectionCommand))>
<KnownType(GetType(ConfigurationCommand))>
<KnownType(GetType(SuppressCommand))>
<KnownType(GetType(CommandSourceInfo))>
<KnownType(GetType(SetCustomPropertyCommand))>
<KnownType(GetType(ExcelCommandSourceInfo))>
<KnownType(GetType(ReadDimensionCommand))>
<KnownType(GetType(ReadCustomPropertyCommand))>
<KnownType(GetType(PdmCheckOutFilesCommand))>
<KnownType(GetType(RunSolidWorksMacroCommand))>
<KnownType(GetType(ShowNamedViewCommand))>
<KnownType(GetType(SendKeysCommand))>
<KnownType(GetType(SetDensityCommand))>
<KnownType(GetType(SetViewScaleCommand))>
<KnownType(GetType(SetMaterialCommand))>
<KnownType(GetType(InsertComponentCommand))>
<KnownType(GetType(ReplaceComponentCommand))>
<KnownType(GetType(PackAndGoCommand))>
<KnownType(GetType(PurgeCommand))>
<KnownType(GetType(PdmLoginCommand))>
<KnownType(GetType(PdmLoginExCommand))>
<KnownType(GetType(PdmLoginWindowsCommand))>
<KnownType(GetType(PdmAddFilesCommand))>
<KnownType(GetType(PdmCheckOutFileCommand))>
<KnownType(GetType(PdmSetFileVariablesCommand))>
<KnownType(GetType(PdmExecuteTemplateCommand))>
<KnownType(GetType(PdmCheckInFileCommand))>
<KnownType(GetType(PdmAddFileCommand))>
<KnownType(GetType(PdmSetFileVariableCommand))>
<KnownType(GetType(PdmSetFolderVariableCommand))>
<KnownType(GetType(PdmSetFolderVariablesCommand))>
<KnownType(GetType(SetComponentReferenceCommand))>
<KnownType(GetType(MateComponentsCommand))>
<KnownType(GetType(PdmCheckInFilesCommand))>
<KnownType(GetType(PdmCreateFolderCommand))>
<KnownType(GetType(UploadDirectoryCommand))>
<KnownType(GetType(UploadFileCommand))>
Partial Public MustInherit Class Command
  Implements INotifyPropertyChanged


#Region "Add Command"

  ''' <summary>
  ''' Yields every type in this assembly that can be assigned to Command, including Command itself
  ''' and MustInherit types such as PdmPathCommand; types in other assemblies are not found. Being
  ''' an iterator, the scan reruns on each enumeration, and GetTypes throws
  ''' ReflectionTypeLoadException if any type fails to load.
  ''' </summary>
  Private Shared Iterator Function GetConcreteSubClasses() As IEnumerable(Of Type)
    For Each t As Type In GetType(Command).Assembly.GetTypes()
      If GetType(Command).IsAssignableFrom(t) Then
        Yield t
      End If
    Next
  End Function

#End Region



End Class

Partial Public MustInherit Class CommandEnumerator
  Implements IEnumerator(Of Command)

  ''' <summary>
  ''' The flag is set on every call and the If body is empty, so repeated calls behave the same as
  ''' the first.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
    End If
    Me.disposedValue = True
  End Sub

#Region "IDisposable Support"

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    ' Tells the runtime not to run a finalizer for this instance once Dispose has run.
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class

Public MustInherit Class PdmPathCommand
  Inherits PdmCommand


  ''' <summary>
  ''' IsRequired is not set, so a payload without PdmPath deserializes with Nothing here.
  ''' </summary>
  <DataMember()>
  <CommandArgument()>
  Public Property PdmPath As String


End Class
