''' <summary>
''' Enumeration the enumerates the tabs shown in profile editor mode.
''' </summary>
Public Enum ProfileEditorTabIndex
    ''' <summary>
    ''' Result modes.
    ''' </summary>
    Modes

    ''' <summary>
    ''' Variables.
    ''' </summary>
    Variables

    ''' <summary>
    ''' Classifications.
    ''' </summary>
    Classifications

    ''' <summary>
    ''' Lists.
    ''' </summary>
    Lists

    ''' <summary>
    ''' Filenames.
    ''' </summary>
    FileNames

    ''' <summary>
    ''' Directory names.
    ''' </summary>
    DirectoryNames

    ''' <summary>
    ''' Number generators.
    ''' </summary>
    NumberGenerators

    ''' <summary>
    ''' Vault connections.
    ''' </summary>
    VaultConnections

    ''' <summary>
    ''' Custom actions.
    ''' </summary>
    CustomActions

    ''' <summary>
    ''' Shared activities.
    ''' </summary>
    SharedActivities = 9

    ''' <summary>
    ''' Environments.
    ''' </summary>
    Environments = 10

    ''' <summary>
    ''' Features.
    ''' </summary>
    Features = 11

    ''' <summary>
    ''' The selected tab is undefined or unknown.
    ''' </summary>
    Unknown = -1
End Enum
