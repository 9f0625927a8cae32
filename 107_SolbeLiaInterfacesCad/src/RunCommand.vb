' Defines the run-style commands: an abstract RunCommand base, a macro call, an executable launch,
' a script run through wscript.exe, and a family of ObveVikCommand subclasses that each drive one
' verb of a command-line tool. Each command reports ObjectName and Value to the base Command and
' builds a ToString summary that includes Index. For executables the launch line is
' PathToExecutable plus EffectiveArguments: the plain executable passes its argument field
' unchanged, the script variant prepends the quoted script path, and ObveVikCommand assembles
' global options, then its CommandVerb, then the options each derived class appends in
' AppendCommandArguments. ObveVik commands start with an empty PathToExecutable, which
' ResolveExecutablePath fills in, so it needs to run before the path is read. Every string value
' on an ObveVik line passes through QuoteArgument so that spaces, quotes and backslashes survive
' command-line parsing.
Imports System.Runtime.Serialization

#Region " Run action "

''' <summary>
''' Represents a run action
''' </summary>
<DataContract()>
Public MustInherit Class RunCommand
    Inherits Command

    ''' <summary>
    ''' Initializes a new instance of this class.
    ''' </summary>
    Protected Sub New()

        ' Construction is left entirely to Command; RunCommand holds no state, so derived classes
        ' carry all run settings.
        MyBase.New()

    End Sub

End Class

''' <summary>
''' Specifies an Excel-macro to run.
''' </summary>
''' <remarks>
''' Only macro-calls that take one argument are supported.
''' </remarks>
<CommandType(CommandType.Run)>
<SelectionType(SelectionType.Unknown)>
Public Class RunExcelMacroCommand
    Inherits RunCommand

    ''' <summary>
    ''' Macro name, reported both as ObjectName and in ToString; Nothing until set by the
    ''' two-argument constructor or the property.
    ''' </summary>
    Private _methodName As String
    ''' <summary>
    ''' Single macro argument of any type; ToString treats Nothing as no argument and drops its
    ''' 'with argument' clause.
    ''' </summary>
    Private _argument As Object

    ''' <summary>
    ''' Leaves MethodName and Argument as Nothing until the properties are assigned.
    ''' </summary>
    Public Sub New()

        ' Call constructor of the base class
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Writes both fields directly without going through the property setters; neither value is
    ''' checked.
    ''' </summary>
    Public Sub New(methodName As String, argument As Object)

        ' Call constructor of the base class
        MyBase.New()

        ' Set members
        _methodName = methodName
        _argument = argument

    End Sub

    Public Property MethodName As String
        Get
            Return _methodName
        End Get
        Set(value As String)
            _methodName = value
        End Set
    End Property

    Public Property Argument As Object
        Get
            Return _argument
        End Get
        Set(value As Object)
            _argument = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the same field as MethodName, so the macro name and ObjectName cannot disagree.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _methodName
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored object itself, not a string form, so callers receive whatever type was
    ''' assigned to Argument.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return _argument
        End Get
    End Property

    ''' <summary>
    ''' Always True for this command, independent of MethodName and Argument; there is no setter.
    ''' </summary>
    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Example: Index 3, MethodName Update and Argument 5 give 'Command 3: Run excel macro Update
    ''' with argument 5'; with Argument Nothing the text ends after the macro name.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim stringRepresentation As String

        ' Only Nothing selects the short form; an empty-string argument still takes the long form
        ' and prints a blank after 'with argument'.
        If Argument Is Nothing Then
            stringRepresentation =
                String.Format("Command {0}: Run excel macro {1}", Me.Index, Me.MethodName)
        Else
            stringRepresentation = String.Format("Command {0}: Run excel macro {1} with argument {2}",
                                                 Me.Index,
                                                 Me.MethodName,
                                                 Me.Argument)
        End If
        Return stringRepresentation

    End Function

End Class

''' <summary>
''' Specifies an executable to run.
''' </summary>
<CommandType(CommandType.Run)>
<SelectionType(SelectionType.Unknown)>
Public Class RunExecutableCommand
    Inherits RunCommand

    ''' <summary>
    ''' Executable to launch, also reported as ObjectName; for RunVbScriptCommand it holds the
    ''' script host, and for ObveVik commands it stays empty unless assigned or filled by
    ''' ResolveExecutablePath.
    ''' </summary>
    Private _pathToExecutable As String
    ''' <summary>
    ''' Argument text as entered; derived classes may build a different line in EffectiveArguments
    ''' rather than use it directly.
    ''' </summary>
    Private _arguments As String
    Private _useShellExecute As Boolean

    ''' <summary>
    ''' Leaves path and arguments as Nothing and UseShellExecute as False.
    ''' </summary>
    Public Sub New()

        ' Call the constructor of the base class
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Stores both values as given; UseShellExecute keeps its False default.
    ''' </summary>
    Public Sub New(pathToExecutable As String, arguments As String)

        ' Call the constructor of the base class
        MyBase.New()

        ' Set members
        _pathToExecutable = pathToExecutable
        _arguments = arguments

    End Sub

    Public Property PathToExecutable As String
        Get
            Return _pathToExecutable
        End Get
        Set(value As String)
            _pathToExecutable = value
        End Set
    End Property

    ''' <summary>
    ''' Overridable, and RunVbScriptCommand reads it through this property in EffectiveArguments,
    ''' Value and ToString, so an override changes all three.
    ''' </summary>
    Public Overridable Property Arguments As String
        Get
            Return _arguments
        End Get
        Set(value As String)
            _arguments = value
        End Set
    End Property

    Public Property UseShellExecute As Boolean
        Get
            Return _useShellExecute
        End Get
        Set(value As Boolean)
            _useShellExecute = value
        End Set
    End Property

    ''' <summary>
    ''' This base returns the argument field directly, so overriding Arguments does not change it;
    ''' RunVbScriptCommand prefixes the script path, and ObveVikCommand builds the whole line from
    ''' its own properties without reading Arguments.
    ''' </summary>
    Public Overridable ReadOnly Property EffectiveArguments As String
        Get
            Return _arguments
        End Get
    End Property

    ''' <summary>
    ''' Reports the executable path as the object the command acts on; RunVbScriptCommand and the
    ''' ObveVik classes replace it.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _pathToExecutable
        End Get
    End Property

    ''' <summary>
    ''' Returns the argument field, not EffectiveArguments, so the value seen by the base differs
    ''' from the generated line in derived classes.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return _arguments
        End Get
    End Property

    ''' <summary>
    ''' Example: Index 2, path tool.exe and arguments -q give 'Command 2: Run executable tool.exe
    ''' with arguments -q'.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim stringRepresentation As String

        ' Nothing and an empty string both select the short form without the arguments clause.
        If String.IsNullOrEmpty(_arguments) Then
            stringRepresentation = String.Format("Command {0}: Run executable {1}", Me.Index, Me.PathToExecutable)
        Else
            stringRepresentation = String.Format("Command {0}: Run executable {1} with arguments {2}",
                                                 Me.Index,
                                                 Me.PathToExecutable,
                                                 Me.Arguments)
        End If
        Return stringRepresentation

    End Function

End Class

''' <summary>
''' Specifies a VbScript to run.
''' </summary>
<CommandType(CommandType.Run)>
<SelectionType(SelectionType.Unknown)>
Public Class RunVbScriptCommand
    Inherits RunExecutableCommand

    ''' <summary>
    ''' Script file to run; with the two-argument constructor the executable itself is the fixed
    ''' host wscript.exe.
    ''' </summary>
    Private _fileName As String

    ''' <summary>
    ''' Unlike the two-argument form, this leaves PathToExecutable as Nothing, so wscript.exe is not
    ''' filled in.
    ''' </summary>
    Public Sub New()

        MyBase.New()

    End Sub

    ''' <summary>
    ''' The first parameter becomes FileName, not the executable path; the base receives wscript.exe
    ''' together with the arguments.
    ''' </summary>
    Public Sub New(pathToExecutable As String, arguments As String)

        ' Call the constructor of the base class
        MyBase.New("wscript.exe", arguments)

        ' Set members
        _fileName = pathToExecutable

    End Sub

    Public Property FileName As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            _fileName = value
        End Set
    End Property

    ''' <summary>
    ''' Reports the script file rather than the host executable the base would report.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _fileName
        End Get
    End Property

    ''' <summary>
    ''' Plain Arguments, without the script path that EffectiveArguments puts in front.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Arguments
        End Get
    End Property

    ''' <summary>
    ''' Builds the host's line as script path followed by Arguments. Example: FileName a.vbs and
    ''' Arguments /x give the quoted result of GetAbsolutePathFor(a.vbs), a space, then /x; an empty
    ''' Arguments leaves a trailing space.
    ''' </summary>
    Public Overrides ReadOnly Property EffectiveArguments As String
        Get
            ' A FileName already wrapped in quote characters is passed to GetAbsolutePathFor with
            ' its quotes and not wrapped again, so the path is not double-quoted.
            If FileName.StartsWith(Chr(34)) And FileName.EndsWith(Chr(34)) Then
                ' File name is already quoted.
                Return String.Format("{0} {1}", Me.SourceInfo.GetAbsolutePathFor(FileName), Arguments)
            Else
                ' Quote file name.
                Return String.Format("""{0}"" {1}", Me.SourceInfo.GetAbsolutePathFor(FileName), Arguments)
            End If
        End Get
    End Property

    Public Overrides Function ToString() As String

        Dim stringRepresentation As String

        ' Tests the Arguments property; Nothing or empty prints only the script name, for example
        ' 'Command 1: Run VbScript a.vbs'.
        If String.IsNullOrEmpty(Arguments) Then
            stringRepresentation = String.Format("Command {0}: Run VbScript {1}", Me.Index, _fileName)
        Else
            stringRepresentation = String.Format("Command {0}: Run VbScript {1} with arguments {2}",
                                                 Me.Index,
                                                 _fileName,
                                                 MyBase.Arguments)
        End If
        Return stringRepresentation

    End Function

End Class


''' <summary>
''' Specifies a ObveVik command to run.
''' </summary>
<CommandType(CommandType.ObveVik)>
<SelectionType(SelectionType.Unknown)>
Public MustInherit Class ObveVikCommand
    Inherits RunExecutableCommand

    ''' <summary>
    ''' A bare file name. ResolveObveVikPath combines it with a directory, or returns it
    ''' alone as a last resort.
    ''' </summary>
    Private Const ObveVikExecutable As String = "ObveVikCommandLine.exe"

    ''' <summary>
    ''' Global option, sent as --profile-path before the verb only when non-empty.
    ''' </summary>
    Private _profilePath As String
    ''' <summary>
    ''' Vault options are emitted before the verb only when non-empty, so a blank value is the same
    ''' as leaving the option out.
    ''' </summary>
    Private _vaultName As String
    Private _vaultUserName As String
    Private _vaultPassword As String
    ''' <summary>
    ''' Adds the bare --vault-get-latest-version flag when True; starts False.
    ''' </summary>
    Private _vaultGetLatestVersion As Boolean
    ''' <summary>
    ''' Starts True, so --use-cad-session appears on every generated line unless this is cleared
    ''' explicitly.
    ''' </summary>
    Private _useCadSession As Boolean = True

    ''' <summary>
    ''' Gets the ObveVik verb for the derived command class.
    ''' </summary>
    Public MustOverride ReadOnly Property CommandVerb As String

    ''' <summary>
    ''' Derived classes must supply CommandVerb, which EffectiveArguments and the base ObjectName
    ''' and ToString all read.
    ''' </summary>
    Protected Sub New()

        ' Call the constructor of the base class
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Distinct from the copy and export profile names, which derived classes send after the verb
    ''' as --profile-name.
    ''' </summary>
    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Profile path")>
    <System.ComponentModel.Description("Path to the ObveVik profile (.cwpx) to use.")>
    Public Property ProfilePath As String
        Get
            Return _profilePath
        End Get
        Set(value As String)
            _profilePath = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("Vault")>
    <System.ComponentModel.DisplayName("Vault name")>
    <System.ComponentModel.Description("Name of the SOLIDWORKS PDM vault to use.")>
    Public Property VaultName As String
        Get
            Return _vaultName
        End Get
        Set(value As String)
            _vaultName = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("Vault")>
    <System.ComponentModel.DisplayName("Vault user name")>
    <System.ComponentModel.Description("User name for the SOLIDWORKS PDM vault.")>
    Public Property VaultUserName As String
        Get
            Return _vaultUserName
        End Get
        Set(value As String)
            _vaultUserName = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("Vault")>
    <System.ComponentModel.DisplayName("Vault password")>
    <System.ComponentModel.Description("Password for the SOLIDWORKS PDM vault.")>
    Public Property VaultPassword As String
        Get
            Return _vaultPassword
        End Get
        Set(value As String)
            _vaultPassword = value
        End Set
    End Property

    <CommandArgument(True)>
    <System.ComponentModel.Category("Vault")>
    <System.ComponentModel.DisplayName("Get latest version")>
    <System.ComponentModel.Description("Get latest version of documents from the SOLIDWORKS PDM vault.")>
    Public Property VaultGetLatestVersion As Boolean
        Get
            Return _vaultGetLatestVersion
        End Get
        Set(value As Boolean)
            _vaultGetLatestVersion = value
        End Set
    End Property

    <CommandArgument(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Use CAD session")>
    <System.ComponentModel.Description("Use an existing CAD session if available.")>
    Public Property UseCadSession As Boolean
        Get
            Return _useCadSession
        End Get
        Set(value As Boolean)
            _useCadSession = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the first candidate found, in order: the install directory read from the registry,
    ''' the directory of the executing assembly, then the bare file name; only the first two are
    ''' checked with File.Exists.
    ''' </summary>
    Private Shared Function ResolveObveVikPath() As String
        ' Try registry key
        Dim controlPanelKeyPath As String = "SOFTWARE\WOW6432Node\GarneRia Software\ObveVik 6"
        ' OpenSubKey returns Nothing when the key is absent; a VB Using block accepts Nothing and
        ' skips disposal, so the check below is enough.
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(controlPanelKeyPath)
            If key IsNot Nothing Then
                Dim pathObj As Object = key.GetValue("Path")
                ' TryCast yields Nothing for a missing value or one stored as a non-string type,
                ' and that case falls through to the assembly directory.
                Dim pathStr As String = TryCast(pathObj, String)
                If Not String.IsNullOrEmpty(pathStr) Then
                    Dim exePath As String = System.IO.Path.Combine(pathStr, ObveVikExecutable)
                    ' A configured directory that lacks the executable is skipped instead of being
                    ' returned as a path that cannot start.
                    If System.IO.File.Exists(exePath) Then
                        Return exePath
                    End If
                End If
            End If
        End Using

        ' Fallback: Try assembly location
        Dim assemblyPath As String = System.IO.Path.GetDirectoryName(
            System.Reflection.Assembly.GetExecutingAssembly().Location)

        ' GetDirectoryName gives Nothing or empty when Location is empty, and this guard keeps
        ' such a result from being combined into a path.
        If Not String.IsNullOrEmpty(assemblyPath) Then
            Dim exePath As String = System.IO.Path.Combine(assemblyPath, ObveVikExecutable)
            If System.IO.File.Exists(exePath) Then
                Return exePath
            End If
        End If

        ' Fallback to command name (assumes in PATH)
        Return ObveVikExecutable
    End Function

    ''' <summary>
    ''' Quotes a value as a single command line argument.
    ''' </summary>
    ''' <param name="value">Value to quote.</param>
    Protected Shared Function QuoteArgument(value As String) As String
        ' Always wraps the value in double quotes even without spaces, so an empty string becomes
        ' a pair of quotes; callers here pass only non-empty values, each guarded by
        ' IsNullOrEmpty.
        Dim sb As New System.Text.StringBuilder("""")
        ' Backslashes are counted and held back because their meaning depends on the character
        ' that follows them.
        Dim backslashes As Integer = 0
        For Each c As Char In value
            If c = "\"c Then
                backslashes += 1
            Else
                If c = """"c Then
                    ' A quote after n backslashes becomes 2n+1 backslashes plus the quote: the
                    ' doubled ones stay literal and the last one escapes the quote. Example: say
                    ' "hi" becomes "say \"hi\"".
                    sb.Append("\"c, backslashes * 2 + 1)
                Else
                    ' Before any other character backslashes are literal, so the held count is
                    ' written back unchanged, keeping C:\dir paths as they are.
                    sb.Append("\"c, backslashes)
                End If
                sb.Append(c)
                ' The run ends at any non-backslash, so the next character starts counting from
                ' zero.
                backslashes = 0
            End If
        Next
        ' Trailing backslashes are doubled so they do not escape the closing quote. Example:
        ' C:\dir\ becomes "C:\dir\\".
        sb.Append("\"c, backslashes * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function


    ''' <summary>
    ''' Global options come first, then the verb, then the derived class's options, and every
    ''' fragment starts with a space, so the line begins with one. Example: defaults plus
    ''' ProfilePath p.cwpx on a copy of a.prt give ' --use-cad-session --profile-path "p.cwpx" Copy
    ''' --document-to-copy "a.prt"'.
    ''' </summary>
    Public Overrides ReadOnly Property EffectiveArguments As String
        Get

            Dim sb As New System.Text.StringBuilder()

            ' Profile settings
            If _useCadSession Then
                sb.Append(" --use-cad-session")
            End If
            ' Empty strings are treated like Nothing, so QuoteArgument never receives a null value
            ' here.
            If Not String.IsNullOrEmpty(_profilePath) Then
                sb.AppendFormat(" --profile-path {0}", QuoteArgument(_profilePath))
            End If

            ' Vault settings
            If Not String.IsNullOrEmpty(_vaultName) Then
                sb.AppendFormat(" --vault-name {0}", QuoteArgument(_vaultName))
            End If
            If Not String.IsNullOrEmpty(_vaultUserName) Then
                sb.AppendFormat(" --vault-user-name {0}", QuoteArgument(_vaultUserName))
            End If
            If Not String.IsNullOrEmpty(_vaultPassword) Then
                sb.AppendFormat(" --vault-password {0}", QuoteArgument(_vaultPassword))
            End If
            If _vaultGetLatestVersion Then
                sb.Append(" --vault-get-latest-version")
            End If

            ' Add verb and command-specific arguments
            sb.Append(String.Format(" {0}", CommandVerb))
            ' Derived options go after the verb; the base implementation appends nothing, so a
            ' class that does not override it produces a line ending in the verb.
            AppendCommandArguments(sb)

            Return sb.ToString()

        End Get
    End Property

    ''' <summary>
    ''' Override to append command-specific arguments to the StringBuilder.
    ''' </summary>
    ''' <param name="sb">StringBuilder to append arguments to.</param>
    Protected Overridable Sub AppendCommandArguments(sb As System.Text.StringBuilder)
        ' Base implementation does nothing
    End Sub

    ''' <summary>
    ''' Reports the verb; each derived class here replaces it with its document or workflow name.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return CommandVerb
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            ' Rebuilt from every option property on each read, so Value always matches the current
            ' settings rather than a stored string.
            Return EffectiveArguments
        End Get
    End Property

    Public Overrides Function ToString() As String

        ' Example: Index 4 with verb Copy gives 'Command 4: ObveVik Copy'; each derived class here
        ' overrides this with its own text.
        Return String.Format("Command {0}: ObveVik {1}", Me.Index, CommandVerb)

    End Function

    ''' <summary>
    ''' Fills PathToExecutable only when it is Nothing or empty, keeping any path set explicitly;
    ''' since the constructors leave it empty, this needs to run before the path is used unless it
    ''' was assigned directly.
    ''' </summary>
    Public Sub ResolveExecutablePath()
        ' If PathToExecutable is empty, try to resolve ObveVik path
        If String.IsNullOrEmpty(PathToExecutable) Then
            ' Try registry first
            PathToExecutable = ResolveObveVikPath()
        End If
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' Assumes the base name contains "Command". Otherwise IndexOf returns -1 and
            ' Substring throws ArgumentOutOfRangeException. The cut is made at the first
            ' occurrence, so a base name of ObveVikCopyCommand yields ObveVikCopy.
            Dim dn = MyBase.DisplayName
            Dim index = dn.IndexOf("Command")
            Dim dotNetClass = dn.Substring(0, index)
            Return dotNetClass
        End Get
    End Property

End Class

''' <summary>
''' Specifies the copy command to run with ObveVik.
''' </summary>
<CommandType(CommandType.ObveVikCopy)>
<SelectionType(SelectionType.Unknown)>
Public Class ObveVikCopyCommand
    Inherits ObveVikCommand

    ''' <summary>
    ''' Each field maps to one option after the verb, and Nothing or empty omits that option.
    ''' </summary>
    Private _documentToCopy As String
    Private _targetDirectory As String
    Private _modeName As String
    Private _copyProfileName As String
    ''' <summary>
    ''' Emits a bare --use-current-session flag; starts False, unlike the base UseCadSession.
    ''' </summary>
    Private _useCurrentSession As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Written between the global options and the copy options in EffectiveArguments.
    ''' </summary>
    Public Overrides ReadOnly Property CommandVerb As String
        Get
            Return "Copy"
        End Get
    End Property

    ''' <summary>
    ''' Marked ObjectName(True), matching the ObjectName override that returns this field; left
    ''' empty, --document-to-copy is omitted.
    ''' </summary>
    <CommandArgument()>
    <ObjectName(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Document to copy")>
    <System.ComponentModel.Description("Path to the document to copy. If not defined, active document is used.")>
    Public Property DocumentToCopy As String
        Get
            Return _documentToCopy
        End Get
        Set(value As String)
            _documentToCopy = value
        End Set
    End Property

    <CommandArgument()>
    <Value(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Target directory")>
    <System.ComponentModel.Description("Target directory for the copy operation.")>
    Public Property TargetDirectory As String
        Get
            Return _targetDirectory
        End Get
        Set(value As String)
            _targetDirectory = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Mode name")>
    <System.ComponentModel.Description("Name or Id of the copy mode to use.")>
    Public Property ModeName As String
        Get
            Return _modeName
        End Get
        Set(value As String)
            _modeName = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Copy profile name")>
    <System.ComponentModel.Description("Name or Id of the copy profile to use.")>
    Public Property CopyProfileName As String
        Get
            Return _copyProfileName
        End Get
        Set(value As String)
            _copyProfileName = value
        End Set
    End Property

    <CommandArgument(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Use current session")>
    <System.ComponentModel.Description("Use the current session directory as target directory.")>
    Public Property UseCurrentSession As Boolean
        Get
            Return _useCurrentSession
        End Get
        Set(value As Boolean)
            _useCurrentSession = value
        End Set
    End Property

    ''' <summary>
    ''' Fixed option order: document, target directory, mode, profile name, then the session flag;
    ''' CopyProfileName goes out as --profile-name, separate from the global --profile-path.
    ''' </summary>
    Protected Overrides Sub AppendCommandArguments(sb As System.Text.StringBuilder)
        ' Document to copy
        If Not String.IsNullOrEmpty(_documentToCopy) Then
            sb.AppendFormat(" --document-to-copy {0}", QuoteArgument(_documentToCopy))
        End If

        ' Target directory
        If Not String.IsNullOrEmpty(_targetDirectory) Then
            sb.AppendFormat(" --target-directory {0}", QuoteArgument(_targetDirectory))
        End If

        ' Mode name
        If Not String.IsNullOrEmpty(_modeName) Then
            sb.AppendFormat(" --mode-name {0}", QuoteArgument(_modeName))
        End If

        ' Copy profile name
        If Not String.IsNullOrEmpty(_copyProfileName) Then
            sb.AppendFormat(" --profile-name {0}", QuoteArgument(_copyProfileName))
        End If

        ' Use current session
        If _useCurrentSession Then
            sb.Append(" --use-current-session")
        End If
    End Sub

    ''' <summary>
    ''' Nothing when DocumentToCopy is unset, rather than falling back to the verb as the base does.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _documentToCopy
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' With no document, String.Format prints Nothing as empty, so the text ends with 'Copy '
        ' and nothing after it.
        Return String.Format("Command {0}: ObveVik Copy {1}", Me.Index, _documentToCopy)
    End Function

End Class

''' <summary>
''' Specifies the export command to run with ObveVik.
''' </summary>
<CommandType(CommandType.ObveVikExport)>
<SelectionType(SelectionType.Unknown)>
Public Class ObveVikExportCommand
    Inherits ObveVikCommand

    ''' <summary>
    ''' Same field set as the copy command; only the document option name and the profile property
    ''' differ.
    ''' </summary>
    Private _documentToExport As String
    Private _targetDirectory As String
    Private _modeName As String
    Private _exportProfileName As String
    Private _useCurrentSession As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Placed between the global options and the export options in EffectiveArguments.
    ''' </summary>
    Public Overrides ReadOnly Property CommandVerb As String
        Get
            Return "Export"
        End Get
    End Property

    <CommandArgument()>
    <ObjectName(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Document to export")>
    <System.ComponentModel.Description("Path to the document to export. If not defined, active document is used.")>
    Public Property DocumentToExport As String
        Get
            Return _documentToExport
        End Get
        Set(value As String)
            _documentToExport = value
        End Set
    End Property

    <CommandArgument()>
    <Value(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Target directory")>
    <System.ComponentModel.Description("Target directory for the export output.")>
    Public Property TargetDirectory As String
        Get
            Return _targetDirectory
        End Get
        Set(value As String)
            _targetDirectory = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Mode name")>
    <System.ComponentModel.Description("Name or Id of the export mode to use.")>
    Public Property ModeName As String
        Get
            Return _modeName
        End Get
        Set(value As String)
            _modeName = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Export profile name")>
    <System.ComponentModel.Description("Name or Id of the export profile to use.")>
    Public Property ExportProfileName As String
        Get
            Return _exportProfileName
        End Get
        Set(value As String)
            _exportProfileName = value
        End Set
    End Property

    <CommandArgument(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Use current session")>
    <System.ComponentModel.Description("Use the current session directory as target directory.")>
    Public Property UseCurrentSession As Boolean
        Get
            Return _useCurrentSession
        End Get
        Set(value As Boolean)
            _useCurrentSession = value
        End Set
    End Property

    ''' <summary>
    ''' Same order as the copy command: document, target directory, mode, --profile-name from
    ''' ExportProfileName, then the session flag.
    ''' </summary>
    Protected Overrides Sub AppendCommandArguments(sb As System.Text.StringBuilder)
        ' Document to export
        If Not String.IsNullOrEmpty(_documentToExport) Then
            sb.AppendFormat(" --document-to-export {0}", QuoteArgument(_documentToExport))
        End If

        ' Target directory
        If Not String.IsNullOrEmpty(_targetDirectory) Then
            sb.AppendFormat(" --target-directory {0}", QuoteArgument(_targetDirectory))
        End If

        ' Mode name
        If Not String.IsNullOrEmpty(_modeName) Then
            sb.AppendFormat(" --mode-name {0}", QuoteArgument(_modeName))
        End If

        ' Export profile name
        If Not String.IsNullOrEmpty(_exportProfileName) Then
            sb.AppendFormat(" --profile-name {0}", QuoteArgument(_exportProfileName))
        End If

        ' Use current session
        If _useCurrentSession Then
            sb.Append(" --use-current-session")
        End If
    End Sub

    ''' <summary>
    ''' Nothing when DocumentToExport is unset, rather than falling back to the verb.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _documentToExport
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' With no document, the text ends with 'Export ' and nothing after it.
        Return String.Format("Command {0}: ObveVik Export {1}", Me.Index, _documentToExport)
    End Function

End Class

''' <summary>
''' Specifies the export table command to run with ObveVik.
''' </summary>
<CommandType(CommandType.ObveVikExportTable)>
<SelectionType(SelectionType.Unknown)>
Public Class ObveVikExportTableCommand
    Inherits ObveVikCommand

    ''' <summary>
    ''' No session flag here; this command adds table name, export name and result file name options
    ''' instead.
    ''' </summary>
    Private _documentToExport As String
    Private _targetDirectory As String
    Private _tableName As String
    Private _exportName As String
    Private _modeName As String
    Private _resultFileName As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Placed between the global options and the table options in EffectiveArguments.
    ''' </summary>
    Public Overrides ReadOnly Property CommandVerb As String
        Get
            Return "ExportTable"
        End Get
    End Property

    <CommandArgument()>
    <ObjectName(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Document to export")>
    <System.ComponentModel.Description("Path to the document to export. If not defined, active document is used.")>
    Public Property DocumentToExport As String
        Get
            Return _documentToExport
        End Get
        Set(value As String)
            _documentToExport = value
        End Set
    End Property

    <CommandArgument()>
    <Value(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Target directory")>
    <System.ComponentModel.Description("Target directory for the export file.")>
    Public Property TargetDirectory As String
        Get
            Return _targetDirectory
        End Get
        Set(value As String)
            _targetDirectory = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Table name")>
    <System.ComponentModel.Description("Name of the table to export.")>
    Public Property TableName As String
        Get
            Return _tableName
        End Get
        Set(value As String)
            _tableName = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Export name")>
    <System.ComponentModel.Description("Name or Id of the export to use.")>
    Public Property ExportName As String
        Get
            Return _exportName
        End Get
        Set(value As String)
            _exportName = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Mode name")>
    <System.ComponentModel.Description("Name or Id of the export mode to use.")>
    Public Property ModeName As String
        Get
            Return _modeName
        End Get
        Set(value As String)
            _modeName = value
        End Set
    End Property

    ''' <summary>
    ''' Left empty, no --result-file-name is sent at all.
    ''' </summary>
    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Result file name")>
    <System.ComponentModel.Description("File name for the export result. If not defined, the file name is defined by export settings.")>
    Public Property ResultFileName As String
        Get
            Return _resultFileName
        End Get
        Set(value As String)
            _resultFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Order: document, target directory, table name, export name, mode, result file name, each
    ''' skipped when empty.
    ''' </summary>
    Protected Overrides Sub AppendCommandArguments(sb As System.Text.StringBuilder)
        ' Document to export
        If Not String.IsNullOrEmpty(_documentToExport) Then
            sb.AppendFormat(" --document-to-export {0}", QuoteArgument(_documentToExport))
        End If

        ' Target directory
        If Not String.IsNullOrEmpty(_targetDirectory) Then
            sb.AppendFormat(" --target-directory {0}", QuoteArgument(_targetDirectory))
        End If

        ' Table name
        If Not String.IsNullOrEmpty(_tableName) Then
            sb.AppendFormat(" --table-name {0}", QuoteArgument(_tableName))
        End If

        ' Export name
        If Not String.IsNullOrEmpty(_exportName) Then
            sb.AppendFormat(" --export-name {0}", QuoteArgument(_exportName))
        End If

        ' Mode name
        If Not String.IsNullOrEmpty(_modeName) Then
            sb.AppendFormat(" --mode-name {0}", QuoteArgument(_modeName))
        End If

        ' Result file name
        If Not String.IsNullOrEmpty(_resultFileName) Then
            sb.AppendFormat(" --result-file-name {0}", QuoteArgument(_resultFileName))
        End If
    End Sub

    ''' <summary>
    ''' Reports the document, not the table name, as the object acted on.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _documentToExport
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' With no document, the text ends with 'ExportTable ' and nothing after it.
        Return String.Format("Command {0}: ObveVik ExportTable {1}", Me.Index, _documentToExport)
    End Function

End Class

''' <summary>
''' Specifies the custom action command to run with ObveVik.
''' </summary>
<CommandType(CommandType.ObveVikCustomAction)>
<SelectionType(SelectionType.Unknown)>
Public Class ObveVikCustomActionCommand
    Inherits ObveVikCommand

    ''' <summary>
    ''' No target directory: this command carries only the document, mode and custom action.
    ''' </summary>
    Private _documentToOpen As String
    Private _modeName As String
    Private _customActionName As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Placed between the global options and the custom action options in EffectiveArguments.
    ''' </summary>
    Public Overrides ReadOnly Property CommandVerb As String
        Get
            Return "CustomAction"
        End Get
    End Property

    <CommandArgument()>
    <ObjectName(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Document to open")>
    <System.ComponentModel.Description("Path to the document to open. If not defined, active document is used.")>
    Public Property DocumentToOpen As String
        Get
            Return _documentToOpen
        End Get
        Set(value As String)
            _documentToOpen = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Mode name")>
    <System.ComponentModel.Description("Name or Id of the mode in which the custom action is defined.")>
    Public Property ModeName As String
        Get
            Return _modeName
        End Get
        Set(value As String)
            _modeName = value
        End Set
    End Property

    <CommandArgument()>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Custom action name")>
    <System.ComponentModel.Description("Name or Id of the custom action to run.")>
    Public Property CustomActionName As String
        Get
            Return _customActionName
        End Get
        Set(value As String)
            _customActionName = value
        End Set
    End Property

    ''' <summary>
    ''' CustomActionName goes out as --custom-action, under a different name from the property.
    ''' </summary>
    Protected Overrides Sub AppendCommandArguments(sb As System.Text.StringBuilder)

        ' Document to open
        If Not String.IsNullOrEmpty(_documentToOpen) Then
            sb.AppendFormat(" --document-to-open {0}", QuoteArgument(_documentToOpen))
        End If

        ' Mode name
        If Not String.IsNullOrEmpty(_modeName) Then
            sb.AppendFormat(" --mode-name {0}", QuoteArgument(_modeName))
        End If

        ' Custom action name
        If Not String.IsNullOrEmpty(_customActionName) Then
            sb.AppendFormat(" --custom-action {0}", QuoteArgument(_customActionName))
        End If

    End Sub

    ''' <summary>
    ''' ObjectName reports the document while ToString reports the custom action, so the two can
    ''' differ for the same command.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _documentToOpen
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Shows the custom action name, while the other ObveVik commands show their
        ' document or workflow.
        Return String.Format("Command {0}: ObveVik CustomAction {1}", Me.Index, _customActionName)
    End Function

End Class

''' <summary>
''' Specifies the run workflow command to run with ObveVik.
''' </summary>
<CommandType(CommandType.ObveVikRunWorkflow)>
<SelectionType(SelectionType.Unknown)>
Public Class ObveVikRunWorkflowCommand
    Inherits ObveVikCommand

    ''' <summary>
    ''' The workflow name is both the ObjectName and the first option after the verb.
    ''' </summary>
    Private _workflowName As String
    Private _workflowArguments As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Placed between the global options and the workflow options in EffectiveArguments.
    ''' </summary>
    Public Overrides ReadOnly Property CommandVerb As String
        Get
            Return "RunWorkflow"
        End Get
    End Property

    <CommandArgument()>
    <ObjectName(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Workflow name")>
    <System.ComponentModel.Description("Name of the workflow to run.")>
    Public Property WorkflowName As String
        Get
            Return _workflowName
        End Get
        Set(value As String)
            _workflowName = value
        End Set
    End Property

    ''' <summary>
    ''' The pipe-delimited key and value text is not split here; it travels as one string.
    ''' </summary>
    <CommandArgument()>
    <Value(True)>
    <System.ComponentModel.Category("ObveVik")>
    <System.ComponentModel.DisplayName("Workflow arguments")>
    <System.ComponentModel.Description("Arguments for the workflow in format: key1|value1||key2|value2.")>
    Public Property WorkflowArguments As String
        Get
            Return _workflowArguments
        End Get
        Set(value As String)
            _workflowArguments = value
        End Set
    End Property

    ''' <summary>
    ''' Order: workflow name, then workflow arguments, each skipped when empty.
    ''' </summary>
    Protected Overrides Sub AppendCommandArguments(sb As System.Text.StringBuilder)
        ' Workflow name
        If Not String.IsNullOrEmpty(_workflowName) Then
            sb.AppendFormat(" --workflow-name {0}", QuoteArgument(_workflowName))
        End If

        ' Workflow arguments
        If Not String.IsNullOrEmpty(_workflowArguments) Then
            ' Sent as one quoted argument, so pipes and spaces stay inside it. Example: a|1||b|2
            ' becomes --workflow-arguments "a|1||b|2".
            sb.AppendFormat(" --workflow-arguments {0}", QuoteArgument(_workflowArguments))
        End If
    End Sub

    ''' <summary>
    ''' Nothing when WorkflowName is unset, rather than falling back to the verb.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _workflowName
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' With no workflow name, the text ends with 'RunWorkflow ' and nothing after it.
        Return String.Format("Command {0}: ObveVik RunWorkflow {1}", Me.Index, _workflowName)
    End Function

End Class

#End Region
