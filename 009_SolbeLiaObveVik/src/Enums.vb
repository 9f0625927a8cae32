' Declares the namespace's option enumerations and one delegate type. Most members carry explicit
' numbers, and several enumerations add alias members that reuse an earlier member's value, so two
' names compare equal. ListSynchronizationMode alone uses power-of-two values past Automatic,
' letting its members be combined bitwise.
Namespace SolbeLia.ObveVik
  ''' <summary>
  ''' No explicit values here, so None is 0 and Monitor is 1 by position; inserting a member would
  ''' shift Monitor.
  ''' </summary>
  Public Enum AuthenticationType
    None
    Monitor
  End Enum

  ''' <summary>
  ''' DoNothing is 0, the value an unset field of this type holds.
  ''' </summary>
  Public Enum CloseDocumentBehavior
    DoNothing = 0
    PromptForClosingDocuments = 1
    CloseDocuments = 2
  End Enum

  ''' <summary>
  ''' With one member at 0, every variable of this type, set or not, holds CurrentDate.
  ''' </summary>
  Public Enum DateDefaultValueType
    CurrentDate = 0
  End Enum

  Public Enum DefaultValueBehaviour
    ''' <summary>
    ''' The square brackets let the reserved word Default serve as a member name, as with
    ''' [ReadOnly], [String], [Integer] and [Error] below.
    ''' </summary>
    [Default] = 0
    Activity = 1
  End Enum

  Public Enum DocumentExpressionTarget
    Model = 0
    Configuration = 1
    CutListItem = 2
    BendExpressionEditor = 3
  End Enum

  Public Enum DragDropBehavior
    Disabled = 0
    CanBeCopied = 1
  End Enum

  Public Enum DrawingSearchMode
    ExactFileName = 0
    StartsWithFileName = 1
    AnyFileName = 2
  End Enum

  ''' <summary>
  ''' The result arrives typed as Object, so a handler must cast it to whatever the editor produced.
  ''' </summary>
  Public Delegate Sub EditorClosedDelegate(wasCancelled As Boolean, result As Object)

  Public Enum ExistingFileAction
    Skip = 0
    Overwrite = 1
    ''' <summary>
    ''' Replace and Overwrite are both 1, so they compare equal. When ToString is called on 1, .NET
    ''' does not specify which of the two names it returns.
    ''' </summary>
    Replace = Overwrite
  End Enum

  Public Enum ExportOrder
    Table = 0
    BottomUp = 1
  End Enum

  Public Enum FileNameSource
    FirstItem = 0
    ActiveDocument = 1
    ''' <summary>
    ''' CurrentDocument is only another name for ActiveDocument, value 1.
    ''' </summary>
    CurrentDocument = ActiveDocument
  End Enum

  Public Enum FormatVariableSource
    Value = 0
    ValueSource = 1
  End Enum

  Public Enum HorizontalAlignment
    Left = 0
    Center = 1
    Right = 2
  End Enum

  Public Enum InsertOrder
    Before = 0
    After = 1
  End Enum

  ''' <summary>
  ''' Each member has an explicit number; add new members with new numbers rather than renumbering
  ''' existing ones.
  ''' </summary>
  Public Enum ItemProperty
    RowNumber = 0
    FileName = 1
    DirectoryName = 2
    ConfigurationName = 3
    FeatureName = 4
    FullPath = 5
    ItemDefinitionName = 6
    Level = 7
    Position = 8
    BomPosition = 9
    FormattedPosition = 10
    EmptyRootLevelFormattedPosition = 11
    Count = 12
    TotalCount = 13
    Quantity = 14
    QuantityPerItem = 15
    TotalQuantity = 16
    PreviewImage = 17
    ItemId = 18
    ''' <summary>
    ''' The aliases take no numbers of their own, so DisplayName continues at 19 after ItemId's 18.
    ''' For example, FullName equals FullPath, 5, and Preview equals PreviewImage, 17.
    ''' </summary>
    FullName = FullPath
    FileLocation = DirectoryName
    ItemPosition = Position
    FriendlyPosition = FormattedPosition
    FriendlyPositionRootLevelEmpty = EmptyRootLevelFormattedPosition
    QuantityPerParent = QuantityPerItem
    Preview = PreviewImage
    DisplayName = 19
  End Enum

  Public Enum ListEditMode
    Editable = 0
    [ReadOnly] = 1
    ReadOnlySearchable = 2
    Strict = 3
  End Enum

  ''' <summary>
  ''' None is 0, Automatic is 1, and the remaining members double from 2 to 32, so their bits never
  ''' overlap. For example, Manual Or Incremental is 2 + 8 = 10, and that value still contains both
  ''' flags.
  ''' </summary>
  Public Enum ListSynchronizationMode
    None = 0
    Automatic = 1
    Manual = 2
    Server = 4
    Incremental = 8
    UserBehavior = 16
    IncludeDocumentRelated = 32
  End Enum

  Public Enum MakeIndependentMultiSelectionMode
    MatchDocumentName = 0
    ForEechSelection = 1
    TreatAsNew = 2
    UniqueOnSelection = 3
  End Enum

  Public Enum MakeIndependentTargetDirectorySource
    SourceDirectory = 0
    TopLevelAssembly = 1
    ParentAssembly = 2
    ActiveDocument = 3
    Component = 4
    ItemDirectory = 5
    ParentDrawingDirectory = 6
    ParentItemDirectory = 7
    Selection = 8
  End Enum

  Public Enum ModeIcon
    UseDefaultIcon = 0
    PropertiesMode = 1
    CopyMode = 2
    PrintMode = 3
    SaveAsMode = 4
    MakeIndependentMode = 5
    Archive = 6
    Automation = 7
    Euro = 8
    Favorites = 9
    ExportMode = 10
    MacroMode = 11
    Presentation = 12
    Search = 13
    Table = 14
    TextDocument = 15
    User = 16
  End Enum

  Public Enum NumberSequenceDefaultValueType
    NextNumber = 0
  End Enum

  Public Enum PdfCombineOrder
    Alphabetical = 0
    Export = 1
    ''' <summary>
    ''' Name aliases Alphabetical, so an unset value and Name both mean 0.
    ''' </summary>
    Name = Alphabetical
  End Enum

  ''' <summary>
  ''' Restricted roles are 4 to 7, each four above its unrestricted counterpart, e.g. Reader 0 and
  ''' RestrictedReader 4.
  ''' </summary>
  Public Enum PlatformAccessRole
    Reader = 0
    Contributor = 1
    Author = 2
    Leader = 3
    RestrictedReader = 4
    RestrictedContributor = 5
    RestrictedAuthor = 6
    RestrictedLeader = 7
  End Enum

  Public Enum PlatformAuthenticationMethod
    PassportAuthentication = 0
    AgentAuthentication = 1
    ''' <summary>
    ''' Both pairs are aliases: Passport equals PassportAuthentication at 0, and PdmVault equals
    ''' AgentAuthentication at 1.
    ''' </summary>
    Passport = PassportAuthentication
    PdmVault = AgentAuthentication
  End Enum

  Public Enum ReadValueFrom
    CurrentItem = 0
    ParentItem = 1
    ParentItemIfEmpty = 2
    SourceItem = 3
    SourceItemHierarchyWithValue = 4
  End Enum

  Public Enum SearchFilterMode
    Contains = 0
    StartsWith = 1
    EndsWith = 2
    Exact = 3
    ContainsWord = 4
    StartsWithWord = 5
    EndsWithWord = 6
  End Enum

  Public Enum SelectorVariableTargetType
    Dimension = 0
    Selected = 1
  End Enum

  Public Enum TimeSpanUnit
    Years = 0
    Months = 1
    Days = 2
    Hours = 3
    Minutes = 4
    Seconds = 5
  End Enum

  Public Enum UserNameDefaultValueType
    LoginName = 0
  End Enum

  ''' <summary>
  ''' Levels rise with severity, but Error is 4, not 3, so the values are not a contiguous range.
  ''' </summary>
  Public Enum ValidationLevel
    Ok = 0
    Information = 1
    Warning = 2
    [Error] = 4
    ''' <summary>
    ''' None aliases Ok, so a check against None also matches Ok at 0.
    ''' </summary>
    None = Ok
  End Enum

  Public Enum VariableDataType
    [String] = 0
    [Integer] = 1
    Float = 2
    ''' <summary>
    ''' Five aliases map onto only three values. Text is 0, Whole_Number is 1, and Real_Number, Real
    ''' and Number are all Float, 2.
    ''' </summary>
    Text = [String]
    Whole_Number = [Integer]
    Real_Number = Float
    Real = Float
    Number = Float
  End Enum
End Namespace
