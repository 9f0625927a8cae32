' Defines serializable command descriptions. The DataContract base lists its derived command types
' as KnownType so a serializer can round-trip them, and it exposes a reflection query for the
' command types in this assembly. The startup command carries an optional version that doubles as
' its Value and drives its display text. The EPDM files base adds a subfolder flag and filter
' list, each tagged with a command argument name.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.Serialization

#Region "Base Object Commands"
<DataContract(), KnownType(GetType(DocumentPrefixCommandInfo)), KnownType(GetType(DocumentCommandInfo)), KnownType(GetType(OpenDocumentCommandInfo)), KnownType(GetType(CloseDocumentCommandInfo)), KnownType(GetType(SaveDocumentAsCommandInfo)), KnownType(GetType(ModelingCommandInfo)), KnownType(GetType(RebuildCommandInfo)), KnownType(GetType(DimensionCommandInfo)), KnownType(GetType(SelectionCommandInfo)), KnownType(GetType(ConfigurationCommandInfo)), KnownType(GetType(SuppressCommandInfo)), KnownType(GetType(CommandSourceInfo)), KnownType(GetType(SetCustomPropertyCommandInfo)), KnownType(GetType(ExcelCommandSourceInfo)), KnownType(GetType(ReadCustomPropertyCommandInfo)), KnownType(GetType(RunCommandInfo)), KnownType(GetType(RunSolidWorksMacroCommandInfo)), KnownType(GetType(ShowNamedViewCommandInfo)), KnownType(GetType(SendKeysCommandInfo)), KnownType(GetType(SetDensityCommandInfo)), KnownType(GetType(SetViewScaleCommandInfo)), KnownType(GetType(SetMaterialCommandInfo)), KnownType(GetType(InsertComponentCommandInfo)), KnownType(GetType(ReplaceComponentCommandInfo)), KnownType(GetType(PackAndGoCommandInfo)), KnownType(GetType(PurgeCommandInfo)), KnownType(GetType(EpdmLoginExCommandInfo)), KnownType(GetType(EpdmLoginWindowsCommandInfo)), KnownType(GetType(EpdmAddFilesCommandInfo)), KnownType(GetType(EpdmCreateFolderCommandInfo)), KnownType(GetType(EpdmCheckInFilesCommandInfo)), KnownType(GetType(MateComponentsCommandInfo)), KnownType(GetType(SetComponentReferenceCommandInfo)), KnownType(GetType(EpdmSetFolderVariablesCommandInfo)), KnownType(GetType(EpdmSetFolderVariableCommandInfo)), KnownType(GetType(EpdmSetFileVariableCommandInfo)), KnownType(GetType(EpdmAddFileCommandInfo)), KnownType(GetType(EpdmCheckInFileCommandInfo)), KnownType(GetType(EpdmExecuteTemplateCommandInfo)), KnownType(GetType(EpdmSetFileVariablesCommandInfo)), KnownType(GetType(EpdmCheckOutFileCommandInfo)), KnownType(GetType(EpdmCheckOutFilesCommandInfo)), KnownType(GetType(UploadFileCommandInfo)), KnownType(GetType(UploadDirectoryCommandInfo)), KnownType(GetType(ReadDimensionCommandInfo)), KnownType(GetType(EpdmLoginCommandInfo))>
Partial Public MustInherit Class CommandInfo
    Implements INotifyPropertyChanged

#Region "Types"

    Public Shared ReadOnly Property Types() As IEnumerable(Of Type)
        Get
            ' The query is deferred, so GetTypes runs again on every enumeration. IsAssignableFrom
            ' is true for CommandInfo itself and for MustInherit subclasses, so the results
            ' include types that cannot be instantiated.
            Return From typeInAsm In GetType(CommandInfo).Assembly.GetTypes() Where GetType(CommandInfo).IsAssignableFrom(typeInAsm)
        End Get
    End Property

#End Region

End Class
#End Region

#Region "Job Execution Commands"
<CommandTypeAttribute(CommandType.StartUpSolidWorks)> _
Public Class StartupSolidWorksCommandInfo
    Inherits JobExecutionCommandInfo

#Region "Parameters"

    ''' <summary>
    ''' Nullable so that leaving it empty means no specific version is requested.
    ''' </summary>
    <DataMember(), Value(), Description("Version of SolidWorks to start."), DisplayName("Version"), Category("Behavior")> _
    Public Property Version As Integer?

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' No target object name applies to this command, so Nothing is returned.
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            ' Boxing the nullable gives Nothing when Version has no value, otherwise the boxed
            ' Integer.
            Return Version
        End Get
    End Property

#End Region

#Region "Methods"
    Public Overrides Function ToString() As String
        ' For example, Version 25 gives "Start SolidWorks version 25", while an empty Version
        ' falls through to the plain text.
        If Version.HasValue = True Then
            Return String.Format("Start SolidWorks version {0}", Version)
        Else
            Return String.Format("Start SolidWorks")
        End If

    End Function 'ToString
#End Region

End Class
#End Region

#Region "EPDM Commands"
Public MustInherit Class EpdmFilesCommandInfo
    Inherits EpdmFileCommandInfo

    ''' <summary>
    ''' Exposed as the "subfolders" command argument, which presumably extends the file selection
    ''' below the folder itself.
    ''' </summary>
    <DataMember()> _
    <CommandArgument("subfolders")> _
    Public Property IncludeSubfolders As Boolean

    ''' <summary>
    ''' Exposed as the "filters" command argument. The property is only declared here, and nothing
    ''' in this class handles an empty or Nothing list.
    ''' </summary>
    <CommandArgument("filters")> _
    <DataMember()> _
    Public Property Filters As IEnumerable(Of String)

End Class
#End Region
