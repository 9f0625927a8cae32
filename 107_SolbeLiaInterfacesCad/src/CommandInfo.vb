' Serves as the abstract root of the serializable command descriptions. Its KnownType attributes
' list the derived types that the DataContractSerializer may meet where a CommandInfo is expected.
' A derived type must appear in this list to be read back through a CommandInfo-typed member. The
' class is partial and implements INotifyPropertyChanged.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<DataContract>
<KnownType(GetType(CloseDocumentCommandInfo))>
<KnownType(GetType(DocumentCommandInfo))>
<KnownType(GetType(OpenDocumentCommandInfo))>
<KnownType(GetType(DocumentPrefixCommandInfo))>
<KnownType(GetType(DimensionCommandInfo))>
<KnownType(GetType(ReadDimensionCommandInfo))>
<KnownType(GetType(ReadCustomPropertyCommandInfo))>
<KnownType(GetType(ExcelCommandSourceInfo))>
<KnownType(GetType(CommandSourceInfo))>
<KnownType(GetType(ConfigurationCommandInfo))>
<KnownType(GetType(EpdmAddFileCommandInfo))>
<KnownType(GetType(EpdmAddFilesCommandInfo))>
<KnownType(GetType(EpdmCheckInFileCommandInfo))>
<KnownType(GetType(EpdmCheckInFilesCommandInfo))>
<KnownType(GetType(EpdmCheckOutFileCommandInfo))>
<KnownType(GetType(EpdmCheckOutFilesCommandInfo))>
<KnownType(GetType(EpdmCreateFolderCommandInfo))>
<KnownType(GetType(EpdmExecuteTemplateCommandInfo))>
<KnownType(GetType(EpdmLoginCommandInfo))>
<KnownType(GetType(EpdmLoginExCommandInfo))>
<KnownType(GetType(EpdmLoginWindowsCommandInfo))>
<KnownType(GetType(EpdmSetFileVariableCommandInfo))>
<KnownType(GetType(EpdmSetFileVariablesCommandInfo))>
<KnownType(GetType(EpdmSetFolderVariableCommandInfo))>
<KnownType(GetType(EpdmSetFolderVariablesCommandInfo))>
<KnownType(GetType(InsertComponentCommandInfo))>
<KnownType(GetType(MateComponentsCommandInfo))>
<KnownType(GetType(ModelingCommandInfo))>
<KnownType(GetType(SetDensityCommandInfo))>
<KnownType(GetType(SetCustomPropertyCommandInfo))>
<KnownType(GetType(SetMaterialCommandInfo))>
<KnownType(GetType(SetComponentReferenceCommandInfo))>
<KnownType(GetType(SelectionCommandInfo))>
<KnownType(GetType(SetViewScaleCommandInfo))>
<KnownType(GetType(SendKeysCommandInfo))>
<KnownType(GetType(SuppressCommandInfo))>
<KnownType(GetType(PackAndGoCommandInfo))>
<KnownType(GetType(PurgeCommandInfo))>
<KnownType(GetType(RebuildCommandInfo))>
<KnownType(GetType(ReplaceComponentCommandInfo))>
<KnownType(GetType(RunCommandInfo))>
<KnownType(GetType(RunSolidWorksMacroCommandInfo))>
<KnownType(GetType(SaveDocumentAsCommandInfo))>
<KnownType(GetType(ShowNamedViewCommandInfo))>
<KnownType(GetType(UploadDirectoryCommandInfo))>
<KnownType(GetType(UploadFileCommandInfo))>
Partial Public MustInherit Class CommandInfo
  Implements INotifyPropertyChanged

  ''' <summary>
  ''' Scans every type defined in the assembly that holds CommandInfo and lazily yields each one
  ''' assignable to CommandInfo. The sequence therefore includes CommandInfo itself and abstract
  ''' intermediates such as SelectionCommandInfo, not only concrete commands.
  ''' </summary>
  Private Iterator Function GetSubtypes() As IEnumerable(Of Type)
    For Each ty In GetType(CommandInfo).Assembly.GetTypes()
      ' IsAssignableFrom is true for the type itself as well as for any subclass, which is why
      ' CommandInfo is among the results.
      If GetType(CommandInfo).IsAssignableFrom(ty) Then
        Yield ty
      End If
    Next
  End Function
End Class
