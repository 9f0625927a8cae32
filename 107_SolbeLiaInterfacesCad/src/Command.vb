' Defines the serializable command objects for CAD operations, a provider of user-preference enum
' lists, and an abstract base for where commands come from. Each command is a DataContract whose
' settable properties carry its arguments as DataMembers, with attributes that mark which property
' acts as the object name and which as the value. Each class overrides ObjectName and Value to
' expose two of its fields as the generic pair its base class works with, and most also override
' ToString to give a one-line description starting with Index. Commands based on SelectionCommand
' derive EffectiveSelectionName from SelectionName through ComponentSelectionName.
' ReplaceReferenceCommand fills its two document paths only when Parse runs after RawValue has
' been set.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolidWorks.Interop.swconst

''' <summary>
''' Stateless helper of shared functions, each returning the members of one SolidWorks
''' user-preference enum as EnumValue items, ordered by name through EnumHelper and with the "sw"
''' prefix stripped from their names. The toggle list is built differently, through SwConstBrowser
''' and the enum's type name.
''' </summary>
Public Class UserPreferenceProvider

  ''' <summary>
  ''' Prefix stripped from every enum member name, so the lists show names without it.
  ''' </summary>
  Private Const SW_ENUM_PREFIX As String = "sw"

  ''' <summary>
  ''' Returns nothing, so its effect has to land on the items of the sequence passed in; every
  ''' caller keeps and returns that same sequence afterwards.
  ''' </summary>
  Private Shared Sub RemoveEnumPrefix(ByVal enums As IEnumerable(Of EnumValue), ByVal prefix As String)
    EnumHelper.RemoveEnumPrefix(enums, prefix)
  End Sub

  Public Shared Function GetUserPreferenceOptions() As IEnumerable(Of EnumValue)
    ' Members come back ordered by name; the prefix is removed in the next step, so the leading
    ' "sw" is still present at this point.
    Dim list = EnumHelper.GetEnumsOrderedByName(Of swUserPreferenceOption_e)("")
    RemoveEnumPrefix(list, SW_ENUM_PREFIX)
    ' Copies into a List so that Remove and Insert below work whatever concrete sequence type
    ' EnumHelper returned.
    Dim result As New List(Of EnumValue)
    result.AddRange(list)
    ' Sort DetailingNoOptionSpecified as the first option
    Dim detailingOption = result.Where(Function(r) r.Name = "DetailingNoOptionSpecified").FirstOrDefault()
    ' When no member has that name, the list keeps its plain name order.
    If detailingOption IsNot Nothing Then
      ' Removing before inserting keeps the entry from appearing twice. For example, [A, B,
      ' DetailingNoOptionSpecified, C] becomes [DetailingNoOptionSpecified, A, B, C]. The name
      ' compared is the one left after the prefix was stripped.
      result.Remove(detailingOption)
      result.Insert(0, detailingOption)
    End If
    Return result
  End Function

  Public Shared Function GetUserPreferenceBooleanTypes() As IEnumerable(Of EnumValue)
    ' Looks the enum up by its type name as a string instead of the generic EnumHelper call. The
    ' prefix is passed to GetEnumValues directly rather than removed afterwards.
    Dim browser As New SwConstBrowser
    Return browser.GetEnumValues("swUserPreferenceToggle_e", SW_ENUM_PREFIX)
  End Function

  Public Shared Function GetUserPreferenceDoubleTypes() As IEnumerable(Of EnumValue)
    ' Same pattern as the option list but without the reordering: members in name order with the
    ' prefix stripped.
    Dim list = EnumHelper.GetEnumsOrderedByName(Of swUserPreferenceDoubleValue_e)("")
    RemoveEnumPrefix(list, SW_ENUM_PREFIX)
    Return list
  End Function

  Public Shared Function GetUserPreferenceIntegerTypes() As IEnumerable(Of EnumValue)
    ' Integer-valued preferences, in name order with the prefix stripped.
    Dim list = EnumHelper.GetEnumsOrderedByName(Of swUserPreferenceIntegerValue_e)("")
    RemoveEnumPrefix(list, SW_ENUM_PREFIX)
    Return list
  End Function

  Public Shared Function GetUserPreferenceStringTypes() As IEnumerable(Of EnumValue)
    ' String-valued preferences, in name order with the prefix stripped.
    Dim list = EnumHelper.GetEnumsOrderedByName(Of swUserPreferenceStringValue_e)("")
    RemoveEnumPrefix(list, SW_ENUM_PREFIX)
    Return list
  End Function

  Public Shared Function GetUserPreferenceStringListTypes() As IEnumerable(Of EnumValue)
    ' String-list preferences, in name order with the prefix stripped.
    Dim list = EnumHelper.GetEnumsOrderedByName(Of swUserPreferenceStringListValue_e)("")
    RemoveEnumPrefix(list, SW_ENUM_PREFIX)
    Return list
  End Function

  Public Shared Function GetUserPreferenceTextFormatTypes() As IEnumerable(Of EnumValue)
    ' Text-format preferences, in name order with the prefix stripped.
    Dim list = EnumHelper.GetEnumsOrderedByName(Of swUserPreferenceTextFormat_e)("")
    RemoveEnumPrefix(list, SW_ENUM_PREFIX)
    Return list
  End Function

  Public Shared Function GetUserPreferenceUnitTypes() As IEnumerable(Of EnumValue)
    ' Unit types, in name order with the prefix stripped.
    Dim list = EnumHelper.GetEnumsOrderedByName(Of swUserUnitsType_e)("")
    RemoveEnumPrefix(list, SW_ENUM_PREFIX)
    Return list
  End Function
End Class

''' <summary>
''' Purge command.
''' </summary>
<DataContract()>
<CommandType(CommandType.Purge)>
<SelectionType(SelectionType.Document)>
Public Class PurgeCommand
  Inherits ModelingCommand

  ''' <summary>
  ''' Purge keeps no field for the object name; it is read back from the command's arguments by the
  ''' ObjectName argument type each time the property is read.
  ''' </summary>
  Public Overrides ReadOnly Property ObjectName As String
    Get
      Return GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
    End Get
  End Property


  ''' <summary>
  ''' Purge carries no value, so Value is always Nothing.
  ''' </summary>
  Public Overrides ReadOnly Property Value As Object
    Get
      Return Nothing
    End Get
  End Property
End Class

''' <summary>
''' Pack and go command.
''' </summary>
<DataContract()>
<CommandType(CommandType.PackAndGo)>
<SelectionType(SelectionType.Document)>
Public Class PackAndGoCommand
  Inherits ModelingCommand

  ''' <summary>
  ''' Like PurgeCommand, the object name is looked up among the command arguments rather than stored
  ''' in a field.
  ''' </summary>
  Public Overrides ReadOnly Property ObjectName As String
    Get
      Return GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Always Nothing. All of this command's settings live in the properties below, which are marked
  ''' CommandArgument(True).
  ''' </summary>
  Public Overrides ReadOnly Property Value As Object
    Get
      Return Nothing
    End Get
  End Property
#Region "Properties"
  ''' <summary>
  ''' Adds a prefix to the files.
  ''' </summary>
  ''' <remarks>Leave as Nothing if you do not want to add a prefix.</remarks>
  <DataMember()>
  <CommandArgument(True)>
  Public Property Prefix As String
  ''' <summary>
  ''' Adds a suffix to the files.
  ''' </summary>
  ''' <remarks>Leave as Nothing if you do not want to add a suffix.</remarks>
  <DataMember()>
  <CommandArgument(True)>
  Public Property Suffix As String
  ''' <summary>
  ''' Copies all referenced documents into a single directory.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  <DefaultValue(True)>
  Public Property FlattenToSingleFolder As Boolean

  ''' <summary>
  ''' Include drawings referencing the copied documents.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  <DefaultValue(True)>
  Public Property IncludeDrawings As Boolean
  ''' <summary>
  ''' Include simulation results files.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  Public Property IncludeSimulationResults As Boolean
  ''' <summary>
  ''' Include suppressed configurations.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  <DefaultValue(True)>
  Public Property IncludeSuppressed As Boolean
  ''' <summary>
  ''' Include toolbox components.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  Public Property IncludeToolBoxComponents As Boolean
  ''' <summary>
  ''' Copies and repackage files to the specified directory.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  Public Property TargetPath As String
  ''' <summary>
  ''' Save copied documents with new name.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  <DefaultValue(True)>
  Public Property OverrideSaveToName As Boolean
  ''' <summary>
  ''' Excludes documents in the specified folder.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  Public Property ExcludePath As String
  ''' <summary>
  ''' Exclude the paths from the list.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  <ListPropertyName("ExcludePathsListName")>
  Public Property ExcludePaths As IList(Of String)
  ''' <summary>
  ''' Exclude the list of paths.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  Public Property ExcludePathsListName As String
  ''' <summary>
  ''' Name of the vault to use.
  ''' </summary>
  <DataMember()>
  <CommandArgument(True)>
  Public Property Vault As String
#End Region

End Class

''' <summary>
''' Mates two components by naming one component and one coordinate-system entity on each side. The
''' four strings are kept in private fields, set either by the four-argument constructor or through
''' the properties. ObjectName and Value expose the two entity names, not the component references.
''' </summary>
<DataContract()>
<CommandType(CommandType.MateComponents)>
<SelectionType(SelectionType.Document)>
<SelectionType(SelectionType.Component)>
Public Class MateComponentsCommand
  Inherits ModelingCommand

  ''' <summary>
  ''' First component's name or reference; shown by ToString as the component being mated.
  ''' </summary>
  Private _reference1 As String
  ''' <summary>
  ''' Coordinate system in the first component; also returned as ObjectName.
  ''' </summary>
  Private _entity1 As String
  ''' <summary>
  ''' Second component's name or reference.
  ''' </summary>
  Private _reference2 As String
  ''' <summary>
  ''' Coordinate system in the second component; also returned as Value.
  ''' </summary>
  Private _entity2 As String

  ''' <summary>
  ''' Leaves all four fields Nothing until the properties are set.
  ''' </summary>
  Public Sub New()
  End Sub

  Public Sub New(reference1 As String, entity1 As String, reference2 As String, entity2 As String)
    _reference1 = reference1
    _entity1 = entity1
    _reference2 = reference2
    _entity2 = entity2
  End Sub


  <DataMember()>
  <Category("Behavior")>
  <DisplayName("Component reference 1")>
  <Description("Component name or component reference of the first component to be mated.")>
  Public Property ComponentReference1 As String
    Get
      Return _reference1
    End Get
    Set(value As String)
      _reference1 = value
    End Set
  End Property


  <DataMember()>
  <Category("Behavior")>
  <DisplayName("Coordinate system name 1")>
  <Description("Name of the coordinate system in the first component.")>
  Public Property EntityName1 As String
    Get
      Return _entity1
    End Get
    Set(value As String)
      _entity1 = value
    End Set
  End Property


  <DataMember()>
  <Category("Behavior")>
  <DisplayName("Component reference 2")>
  <Description("Component name or component reference of the second component to be mated.")>
  Public Property ComponentReference2 As String
    Get
      Return _reference2
    End Get
    Set(value As String)
      _reference2 = value
    End Set
  End Property

  <DataMember()>
  <Category("Behavior")>
  <DisplayName("Coordinate system name 2")>
  <Description("Name of the coordinate system in the second component.")>
  Public Property EntityName2 As String
    Get
      Return _entity2
    End Get
    Set(value As String)
      _entity2 = value
    End Set
  End Property


  ''' <summary>
  ''' Returns the first entity (coordinate system) name, not a component reference.
  ''' </summary>
  Public Overrides ReadOnly Property ObjectName As String
    Get
      Return _entity1
    End Get
  End Property

  ''' <summary>
  ''' Returns the second entity name, so the generic object/value pair covers only the entities.
  ''' </summary>
  Public Overrides ReadOnly Property Value As Object
    Get
      Return _entity2
    End Get
  End Property

  Public Overrides Function ToString() As String
    ' Component references come before entity names. With Index 3, references "A" and "B" and
    ' entities "CS1" and "CS2", this gives "Command 3: Mate component A to B using entities CS1
    ' and CS2."
    Return String.Format("Command {0}: Mate component {1} to {2} using entities {3} and {4}.", Index, _reference1, _reference2, _entity1, _entity2)
  End Function

End Class

''' <summary>
''' Inserts a component file into the assembly and tags the inserted component with a reference. The
''' file name is marked as the object name and the reference as the value, matching the two
''' overrides below.
''' </summary>
<DataContract()>
<CommandType(CommandType.InsertComponent)>
<SelectionType(SelectionType.Document)>
<SelectionType(SelectionType.Component)>
Public Class InsertComponentCommand
  Inherits ModelingCommand

  ''' <summary>
  ''' Path or name of the component file to insert; returned as ObjectName.
  ''' </summary>
  Private _componentFileName As String
  ''' <summary>
  ''' Reference given to the inserted component; returned as Value.
  ''' </summary>
  Private _componentReference As String

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Either argument may be Nothing; nothing here checks them.
  ''' </summary>
  Public Sub New(componentFileName As String, componentReference As String)
    _componentFileName = componentFileName
    _componentReference = componentReference
  End Sub

  ''' <summary>
  ''' File name of the component.
  ''' </summary>

  <DataMember()>
  <CommandArgument>
  <ObjectName(True)>
  <Category("Behavior")>
  <DisplayName("File name")>
  <Description("File name of the component to be inserted.")>
  Public Property ComponentFileName As String
    Get
      Return _componentFileName
    End Get
    Set(value As String)
      _componentFileName = value
    End Set
  End Property

  ''' <summary>
  ''' Component reference.
  ''' </summary>
  ''' <remarks>This reference is set to the inserted component.</remarks>

  <DataMember()>
  <CommandArgument()>
  <Value(True)>
  <Category("Behavior")>
  <DisplayName("Component reference")>
  <Description("Component reference to set to the inserted component.")>
  Public Property ComponentReference As String
    Get
      Return _componentReference
    End Get
    Set(value As String)
      _componentReference = value
    End Set
  End Property

  Public Overrides ReadOnly Property ObjectName As String
    Get
      ' Matches the ObjectName(True) attribute on ComponentFileName.
      Return _componentFileName
    End Get
  End Property

  Public Overrides ReadOnly Property Value As Object
    Get
      ' Matches the Value(True) attribute on ComponentReference.
      Return _componentReference
    End Get
  End Property

  Public Overrides Function ToString() As String
    ' Only the file name is shown; the component reference is left out of the description.
    Return String.Format("Command {0}: Insert new component {1} into assembly", Index, ComponentFileName)
  End Function

End Class

''' <summary>
''' Replaces a selected component with another file. It builds on SelectionCommand, so the component
''' to replace comes from SelectionName. The new file name is the command's value, and the effective
''' name is resolved through GetEffectiveFileName.
''' </summary>
<DataContract()>
<CommandType(CommandType.Replace)>
<SelectionType(SelectionType.Component)>
Public Class ReplaceComponentCommand
  Inherits SelectionCommand

  Private _newComponentFileName As String

  ''' <summary>
  ''' Defaults to True whenever the object is built through a constructor. DataContractSerializer
  ''' creates objects without running field initializers, so a payload that lacks ReAttachMates
  ''' deserializes to False.
  ''' </summary>
  Private _reAttachMates As Boolean = True

  ''' <summary>
  ''' Defaults to False, which replaces only the selected instance.
  ''' </summary>
  Private _replaceAllInstances As Boolean

  Public Sub New()
  End Sub

  Public Sub New(ByVal selectionName As String, ByVal newComponentFileName As String)
    ' The selection name is stored by the base class, and SelectionName reads it back.
    MyBase.New(selectionName)
    _newComponentFileName = newComponentFileName
  End Sub

  ''' <summary>
  ''' Component file name.
  ''' </summary>

  <DataMember()>
  <CommandArgument()>
  <Value(True)>
  <Category("Behavior")>
  <DisplayName("New component filename")>
  <Description("Filename of component to be inserted.")>
  Public Property NewComponentFileName As String
    Get
      Return _newComponentFileName
    End Get
    Set(value As String)
      _newComponentFileName = value
    End Set
  End Property


  ''' <summary>
  ''' Reattach mates after replacing.
  ''' </summary>
  ''' <remarks>True is default. For legacy reasons.</remarks>

  <DataMember()>
  <CommandArgument()>
  <Category("Behavior")>
  <DisplayName("Re-attach mates")>
  <Description("Re-attach mates after replacing.")>
  Public Property ReAttachMates As Boolean
    Get
      Return _reAttachMates
    End Get
    Set(value As Boolean)
      _reAttachMates = value
    End Set
  End Property

  ''' <summary>
  ''' True to replace all instances of the component. False to replace only selected instance.
  ''' </summary>

  <DataMember()>
  <CommandArgument()>
  <Category("Behavior")>
  <DisplayName("Replace all instances")>
  <Description("Replace all instances of the component.")>
  Public Property ReplaceAllInstances As Boolean
    Get
      Return _replaceAllInstances
    End Get
    Set(value As Boolean)
      _replaceAllInstances = value
    End Set
  End Property

  ''' <summary>
  ''' Effective filename.
  ''' </summary>
  ''' <remarks>The actual filename used for this command when performing this replacement.</remarks>

  <CommandArgument()>
  <Category("Behavior")>
  <DisplayName("Effective filename")>
  <Description("Actual filename used for the document.")>
  Public ReadOnly Property EffectiveComponentFileName As String
    Get
      ' Computed on each read from the stored file name. It has no DataMember attribute, so it is
      ' never serialized and always reflects the current NewComponentFileName.
      Return GetEffectiveFileName(_newComponentFileName)
    End Get
  End Property

  Public Overrides ReadOnly Property Value As Object
    Get
      ' Returns the raw file name as entered, not the effective one.
      Return _newComponentFileName
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Replace component {1} with {2}", Index, SelectionName, NewComponentFileName)
  End Function

  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      ' Always runs the selection name through ComponentSelectionName, unlike
      ' SetComponentReferenceCommand, which does so only for names containing '@'.
      Return ComponentSelectionName(SelectionName)
    End Get
  End Property

  Public Overrides ReadOnly Property WriteValueToComment As Boolean
    Get
      ' Returns True, asking the base machinery to write this command's value into a comment.
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
    Get
      ' Returns True, so this command is marked to be waited on until it completes.
      Return True
    End Get
  End Property
End Class

''' <summary>
''' Variant of ReplaceComponentCommand in which ReplaceAllInstances is fixed to True and has no
''' backing field or DataMember. It also overrides ObjectName to derive a model name from the
''' selection name.
''' </summary>
<DataContract()>
<CommandType(CommandType.ReplaceAll)>
<SelectionType(SelectionType.Component)>
Public Class ReplaceAllComponentsCommand
  Inherits SelectionCommand

  Private _newComponentFileName As String

  ''' <summary>
  ''' Same default and deserialization caveat as in ReplaceComponentCommand: True through
  ''' constructors, False when a deserialized payload lacks it.
  ''' </summary>
  Private _reAttachMates As Boolean = True

  Public Sub New()
  End Sub

  Public Sub New(ByVal selectionName As String, ByVal newComponentFileName As String)
    MyBase.New(selectionName)
    _newComponentFileName = newComponentFileName
  End Sub

  ''' <summary>
  ''' Component file name.
  ''' </summary>

  <DataMember()>
  <CommandArgument(True)>
  <Value(True)>
  <Category("Behavior")>
  <DisplayName("New component filename")>
  <Description("Filename of component to be inserted.")>
  Public Property NewComponentFileName As String
    Get
      Return _newComponentFileName
    End Get
    Set(value As String)
      _newComponentFileName = value
    End Set
  End Property


  ''' <summary>
  ''' Effective filename.
  ''' </summary>
  ''' <remarks>The actual filename used for this command when performing this replacement.</remarks>

  <CommandArgument()>
  <Category("Behavior")>
  <DisplayName("Effective filename")>
  <Description("Actual filename used for the document.")>
  Public ReadOnly Property EffectiveComponentFileName As String
    Get
      ' Resolved through the base class on each read, and not serialized.
      Return GetEffectiveFileName(_newComponentFileName)
    End Get
  End Property

  ''' <summary>
  ''' Reattach mates after replacing.
  ''' </summary>
  ''' <remarks>True is default. For legacy reasons.</remarks>

  <DataMember()>
  <CommandArgument()>
  <Category("Behavior")>
  <DisplayName("Re-attach mates")>
  <Description("Re-attach mates after replacing.")>
  Public Property ReAttachMates As Boolean
    Get
      Return _reAttachMates
    End Get
    Set(value As Boolean)
      _reAttachMates = value
    End Set
  End Property

  ''' <summary>
  ''' Replace All Instances.
  ''' </summary>
  ''' <remarks>True to replace all instances of the component. False to replace only selected instance.</remarks>

  <CommandArgument()>
  <Category("Behavior")>
  <DisplayName("Replace all instances")>
  <Description("Replace all instances of the component.")>
  Public ReadOnly Property ReplaceAllInstances As Boolean
    Get
      ' Always replace all instances
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property Value As Object
    Get
      ' Returns the raw new file name as entered.
      Return _newComponentFileName
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Replace all instances of component {1} with {2}", Index, SelectionName, NewComponentFileName)
  End Function

  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      ' Every selection name goes through ComponentSelectionName, whether or not it contains '@'.
      Return ComponentSelectionName(SelectionName)
    End Get
  End Property

  Public Overrides ReadOnly Property ObjectName As String
    Get
      ' Derives the model name from a selection name. For "Bracket-Default@Assembly1", the text
      ' before the first '@' is "Bracket-Default", and the text before its last '-' is
      ' "Bracket". Without a '-' the whole part before '@' is returned, and without an '@' the
      ' selection name is returned as it is. The cut is at the last hyphen, so
      ' "Side-Plate-2@Asm" yields "Side-Plate".
      Dim pos = SelectionName.IndexOf("@"c)
      ' SelectionName must not be Nothing, or IndexOf above throws. When '@' is the first
      ' character, the part before it is empty and the empty string is returned, so "@Asm" yields
      ' "".
      If (pos > -1) Then
        Dim modelConfigFileName = SelectionName.Substring(0, pos)
        Dim posConfig = modelConfigFileName.LastIndexOf("-"c)
        ' A leading hyphen gives posConfig 0 and an empty result, so "-Default@Asm" yields "".
        If (posConfig > -1) Then
          Return modelConfigFileName.Substring(0, posConfig)
        Else
          Return modelConfigFileName
        End If
      Else
        Return SelectionName
      End If
    End Get
  End Property

End Class

''' <summary>
''' Sets the component reference of a selected component. The new reference is the command's value.
''' </summary>
<DataContract()>
<CommandType(CommandType.SetComponentReference)>
<SelectionType(SelectionType.Component)>
Public Class SetComponentReferenceCommand
  Inherits SelectionCommand

  Private _componentReference As String

  Public Sub New()
  End Sub

  Public Sub New(ByVal selectionName As String, ByVal newReference As String)
    MyBase.New(selectionName)
    ' The selection name goes to the base class; only the new reference is kept here.
    _componentReference = newReference
  End Sub

  <DataMember()>
  <CommandArgument()>
  <Value(True)>
  <Category("Behavior")>
  <DisplayName("Component reference")>
  <Description("New value of component reference.")>
  Public Property ComponentReference As String
    Get
      Return _componentReference
    End Get
    Set(value As String)
      _componentReference = value
    End Set
  End Property

  Public Overrides ReadOnly Property Value As Object
    Get
      ' Same field as ComponentReference, matching its Value(True) attribute.
      Return _componentReference
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Set Component Reference of {1} to {2}", Index, SelectionName, ComponentReference)
  End Function

  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      ' Only names containing '@' are converted by ComponentSelectionName. A plain name such as
      ' "Bracket-1" is used exactly as given.
      If (SelectionName.Contains("@")) Then
        Return ComponentSelectionName(SelectionName)
      Else
        Return SelectionName
      End If
    End Get
  End Property

End Class

''' <summary>
''' Replaces one referenced document inside a referencing document with another. Both paths arrive
''' packed in RawValue and are split into ReferencedDocument and NewReference by Parse. Setting
''' RawValue does not parse it, so Parse must run after RawValue is set for the two paths to be
''' filled.
''' </summary>
<DataContract()>
<CommandType(CommandType.ReplaceReference)>
<SelectionType(SelectionType.Document)>
Public Class ReplaceReferenceCommand
  Inherits ModelingCommand

  Private _referencingDocument As String
  ''' <summary>
  ''' Unsplit "referenced;new" text, and the object's Value.
  ''' </summary>
  Private _rawValue As String
  ''' <summary>
  ''' Filled by Parse from the first token, or set directly.
  ''' </summary>
  Private _referencedDocument As String
  ''' <summary>
  ''' Filled by Parse from the second token, or set directly.
  ''' </summary>
  Private _newReference As String

  Public Sub New()
  End Sub

  <DataMember()>
  <CommandArgument()>
  <ObjectName(True)>
  <Category("Behavior")>
  <DisplayName("Referencing document")>
  <Description("Document whose references to modify. The document cannot be open.")>
  Public Property ReferencingDocument As String
    Get
      Return _referencingDocument
    End Get
    Set(value As String)
      _referencingDocument = value
    End Set
  End Property

  <DataMember()>
  <CommandArgument()>
  <Value(False)>
  <Category("Behavior")>
  <DisplayName("Raw value")>
  <Description("Raw value containing referenced document and new reference paths separated by semicolon.")>
  Public Property RawValue As String
    Get
      Return _rawValue
    End Get
    Set(value As String)
      _rawValue = value
    End Set
  End Property

  <DataMember()>
  <CommandArgument()>
  <Category("Behavior")>
  <DisplayName("Referenced document")>
  <Description("Document referenced by ReferencingDocument to be replaced.")>
  Public Property ReferencedDocument As String
    Get
      Return _referencedDocument
    End Get
    Set(value As String)
      _referencedDocument = value
    End Set
  End Property

  <DataMember()>
  <CommandArgument()>
  <Category("Behavior")>
  <DisplayName("New reference")>
  <Description("New document to replace the referenced document with.")>
  Public Property NewReference As String
    Get
      Return _newReference
    End Get
    Set(value As String)
      _newReference = value
    End Set
  End Property


  Public Overrides ReadOnly Property ObjectName As String
    Get
      Return _referencingDocument
    End Get
  End Property

  Public Overrides ReadOnly Property Value As Object
    Get
      ' Returns the unsplit raw text, not the parsed parts.
      Return _rawValue
    End Get
  End Property

  Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
    Get
      ' Returns True, so this command is marked to be waited on until it completes.
      Return True
    End Get
  End Property

  Public Overrides Function ToString() As String
    ' Shows the parsed parts, which are Nothing until Parse has run or they were set directly.
    Return String.Format("Command {0}: Replace reference in {1}, {2} -> {3}", Index, ReferencingDocument, ReferencedDocument, NewReference)
  End Function

  Public Overrides Sub Parse()
    ' When RawValue is Nothing or empty, both paths keep whatever values they already had.
    If String.IsNullOrEmpty(RawValue) = False Then
      Dim tokens = RawValue.Split({";"c})
      ' Only an exact pair is accepted. "a.part;b.part" sets ReferencedDocument to "a.part" and
      ' NewReference to "b.part". Both "a;b;c" and "a" change nothing, while "a;" gives two tokens
      ' and sets NewReference to "".
      If tokens.Length = 2 Then
        ReferencedDocument = tokens(0)
        NewReference = tokens(1)
      End If
    End If
  End Sub

End Class

''' <summary>
''' Describes uploading one file, whose name is held by DocumentCommand. The download URL is a
''' Result-category property with no CommandArgument attribute, and it is exposed as the value.
''' </summary>
<DataContract()>
<CommandType(CommandType.UploadFile)>
<SelectionType(SelectionType.Unknown)>
Public Class UploadFileCommand
  Inherits DocumentCommand

  ''' <summary>
  ''' Nothing until assigned through DownloadUrl; nothing in this class sets it.
  ''' </summary>
  Private _downloadUrl As String

  Public Sub New()
  End Sub

  Public Sub New(ByVal fileName As String)
    ' The file name is stored by the base class and read back as FileName.
    MyBase.New(fileName)
  End Sub

  <DataMember()>
  <Category("Result")>
  <DisplayName("Download url")>
  <Description("Url from which the file can be downloaded.")>
  Public Property DownloadUrl As String
    Get
      Return _downloadUrl
    End Get
    Set(value As String)
      _downloadUrl = value
    End Set
  End Property


  Public Overrides ReadOnly Property Value As Object
    Get
      ' Returns the download URL, so it stays Nothing until the URL has been assigned.
      Return _downloadUrl
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Upload file {1} to AutomateWorks Server", Index, FileName)
  End Function

End Class

''' <summary>
''' Uploads the files of one directory that match a filter. It derives from Command directly rather
''' than from a document or selection command.
''' </summary>
<DataContract()>
<CommandType(CommandType.UploadDirectory)>
<SelectionType(SelectionType.Unknown)>
Public Class UploadDirectoryCommand
  Inherits Command

  ''' <summary>
  ''' Directory whose files are uploaded; returned as ObjectName.
  ''' </summary>
  Private _directoryName As String
  ''' <summary>
  ''' File-name filter; returned as Value.
  ''' </summary>
  Private _filter As String

  Public Sub New()
  End Sub

  Public Sub New(ByVal directoryName As String, ByVal filter As String)
    _directoryName = directoryName
    _filter = filter
  End Sub

  ''' <summary>
  ''' Directory name.
  ''' </summary>

  <DataMember()>
  <CommandArgument()>
  <ObjectName(True)>
  <Category("Behavior")>
  <DisplayName("Directory name")>
  <Description("Directory name of files to be uploaded.")>
  Public Property DirectoryName As String
    Get
      Return _directoryName
    End Get
    Set(value As String)
      _directoryName = value
    End Set
  End Property


  ''' <summary>
  ''' Filter.
  ''' </summary>

  <DataMember()>
  <CommandArgument()>
  <Value(True)>
  <Category("Behavior")>
  <DisplayName("Filter")>
  <Description("File name filter.")>
  Public Property Filter As String
    Get
      Return _filter
    End Get
    Set(value As String)
      _filter = value
    End Set
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Upload directory {1} to AutomateWorks Server", Index, DirectoryName)
  End Function

  Public Overrides ReadOnly Property ObjectName As String
    Get
      ' Matches the ObjectName(True) attribute on DirectoryName.
      Return _directoryName
    End Get
  End Property
  Public Overrides ReadOnly Property Value As Object
    Get
      ' Matches the Value(True) attribute on Filter.
      Return _filter
    End Get
  End Property
End Class


''' <summary>
''' Registers a downloadable file under a display name. The URL is returned as ObjectName and the
''' file name as Value.
''' </summary>
<DataContract()>
<CommandType(CommandType.CreateFile)>
<SelectionType(SelectionType.Unknown)>
Public Class CreateFileCommand
  Inherits Command

  ''' <summary>
  ''' Backing field for DownloadUrl, used as the object name by the override below.
  ''' </summary>
  Private _downloadUri As String
  ''' <summary>
  ''' Name shown in the file list; returned as Value.
  ''' </summary>
  Private _fileName As String

  Public Sub New()
  End Sub

  Public Sub New(downloadUri As String, fileName As String)
    _downloadUri = downloadUri
    _fileName = fileName
  End Sub

  <DataMember()>
  <CommandArgument()>
  <ObjectName(False)>
  <Category("Behavior")>
  <DisplayName("Download url")>
  <Description("Url from which the file can be downloaded.")>
  Public Property DownloadUrl As String
    Get
      Return _downloadUri
    End Get
    Set(value As String)
      _downloadUri = value
    End Set
  End Property

  <DataMember()>
  <CommandArgument()>
  <Value(True)>
  <Category("Behavior")>
  <DisplayName("Filename")>
  <Description("Filename to show in file list.")>
  Public Property FileName As String
    Get
      Return _fileName
    End Get
    Set(value As String)
      _fileName = value
    End Set
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Create file for downloading {1}", Index, DownloadUrl)
  End Function

  Public Overrides ReadOnly Property ObjectName As String
    Get
      ' Returns the URL even though its property carries ObjectName(False).
      Return _downloadUri
    End Get
  End Property

  Public Overrides ReadOnly Property Value As Object
    Get
      ' Matches the Value(True) attribute on FileName.
      Return _fileName
    End Get
  End Property

End Class

''' <summary>
''' Base for describing where a set of commands comes from. KnownType lets DataContractSerializer
''' accept an ExcelCommandSourceInfo wherever a CommandSourceInfo is declared.
''' </summary>
<DataContract()>
<KnownType(GetType(ExcelCommandSourceInfo))>
Public MustInherit Class CommandSourceInfo
  ''' <summary>
  ''' Root directory recorded for the source; kept as a DataMember so it survives serialization.
  ''' </summary>
  <DataMember()>
  Public Property RootDirectoryName As String

  ''' <summary>
  ''' Each subclass decides how a file name is turned into an absolute path.
  ''' </summary>
  Public MustOverride Function GetAbsolutePathFor(ByVal fileName As String) As String
End Class
