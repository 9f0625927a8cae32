' Defines serializable descriptions of CAD and PDM job commands. Each class holds the parameters
' of one kind of command, is tagged with CommandType and SelectionType attributes, and overrides
' ObjectName and Value for its base class. The document commands (open, save as, close) and the
' Epdm commands derive from DocumentPrefixCommandInfo. Its GetEffectiveFileName turns a stored
' name into an absolute path by applying a directory, a prefix and a suffix, and finally the root
' directory from SourceInfo. The Epdm commands return Nothing as ObjectName and the inherited
' GetCommandArgumentString as Value, so their parameters live in properties marked
' CommandArgument. The effective-name properties are recomputed on every read, so prefix, suffix
' and directory must already be set when a name is read.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Text

''' <summary>
''' Describes a call into a macro file: the file path plus the module and method inside it.
''' ObjectName reports the path and Value reports the "module.method" text.
''' </summary>
<DataContract()> _
<SelectionType(SelectionType.Document)> _
<SelectionType(SelectionType.Unknown)> _
<CommandType(CommandType.[Run])> _
Public Class RunSolidWorksMacroCommandInfo
    Inherits RunCommandInfo
    ''' <summary>
    ''' Leaves path, module and method as Nothing until they are set through the properties. Value
    ''' then yields Nothing, because an empty module makes it return the method name alone.
    ''' </summary>
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    ''' <summary>
    ''' Parses the combined "module.method" text into its two parts; the macro path is taken as the
    ''' first argument.
    ''' </summary>
    Public Sub New(ByVal pathToMacroFile As String, moduleAndMethodName As String)
        ' A Nothing or empty name defaults both parts to "main", so new
        ' RunSolidWorksMacroCommandInfo("a.swp", "") calls main.main.
        If String.IsNullOrEmpty(moduleAndMethodName) Then
            _methodName = "main"
            _moduleName = "main"
        Else
            ' IndexOf finds the first dot only. "Macro1.Sub.Run" therefore gives module "Macro1"
            ' and method "Sub.Run", and ".Run" gives an empty module.
            Dim ixOfSeparator As Integer = moduleAndMethodName.IndexOf(".")
            If ixOfSeparator < 0 Then
                ' Text with no dot, such as "Run", is rejected here instead of being treated as a
                ' method name.
                Throw New ParsingCommandFailedException("Failed to parse RunSolidWorksMacroCommandInfo: module and method name are invalid.")
            End If
            _moduleName = moduleAndMethodName.Substring(0, ixOfSeparator)
            _methodName = moduleAndMethodName.Substring(ixOfSeparator + 1)
        End If
        ' The path is stored as given; it is not checked and not made absolute.
        _pathToMacroFile = pathToMacroFile
    End Sub


    Private _pathToMacroFile As String
    <DataMember()> _
    Public Property PathToMacroFile() As String
        Get
            Return _pathToMacroFile
        End Get
        Set(ByVal value As String)
            _pathToMacroFile = value
        End Set
    End Property

    Private _moduleName As String
    <DataMember()> _
    Public Property ModuleName As String
        Get
            Return _moduleName
        End Get
        Set(ByVal value As String)
            _moduleName = value
        End Set
    End Property

    Private _methodName As String
    <DataMember()> _
    Public Property MethodName As String
        Get
            Return _methodName
        End Get
        Set(ByVal value As String)
            _methodName = value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return _pathToMacroFile
        End Get
    End Property

    ''' <summary>
    ''' Rebuilt on each read from the two fields. Module "Module1" with method "main" gives
    ''' "Module1.main". An empty or Nothing module returns the method alone, which matters only when
    ''' the fields were set through the properties or by deserialization.
    ''' </summary>
    Public Overrides ReadOnly Property Value() As Object
        Get
            If String.IsNullOrEmpty(_moduleName) Then
                Return _methodName
            End If
            Return String.Format("{0}.{1}", _moduleName, _methodName)
        End Get
    End Property


    ''' <summary>
    ''' Placeholders 2 and 3 print module and method, and 1 prints the path, e.g. "Command 4: Run
    ''' SolidWorks macro Module1.main in C:\m.swp".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Run SolidWorks macro {2}.{3} in {1}", _
                             Index, _
                             PathToMacroFile, _
                             ModuleName, _
                             MethodName)
    End Function
End Class

''' <summary>
''' Carries a request to give one property of another command type a default value. Both the type
''' and the property are named by text, and the CommandType and Property members resolve that text
''' through reflection.
''' </summary>
<SelectionType(SelectionType.Document)>
<DataContract()>
<SelectionType(SelectionType.Unknown)>
<CommandType(Cad.CommandType.SetDefault)>
Public Class SetDefaultValueCommandInfo
    Inherits JobExecutionCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Private _commandTypeName As String
    <DisplayName("Command type name")>
    <CommandArgument()>
    <DataMember()>
    <Category("Behavior")>
    <Description("Type of command to wich default value should be set.")>
    Public Property CommandTypeName() As String
        Get
            Return _commandTypeName
        End Get
        Set(ByVal value As String)
            _commandTypeName = value
        End Set
    End Property

    Private _propertyName As String
    <Category("Behavior")>
    <DataMember()>
    <Description("Name of property which should be set.")>
    <DisplayName("Property name")>
    <CommandArgument()>
    Public Property PropertyName() As String
        Get
            Return _propertyName
        End Get
        Set(ByVal value As String)
            _propertyName = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object so that any property type can be carried. Value returns it unchanged and no
    ''' conversion happens in this class.
    ''' </summary>
    Private _propertyValue As Object
    <Category("Behavior")>
    <Description("New value of the property.")>
    <DataMember()>
    <DisplayName("Property value")>
    Public Property PropertyValue() As Object
        Get
            Return _propertyValue
        End Get
        Set(ByVal value As Object)
            _propertyValue = value
        End Set
    End Property

    ''' <summary>
    ''' Builds "&lt;namespace of CommandInfo&gt;.&lt;CommandTypeName&gt;Info". For example,
    ''' "OpenDocumentCommand" becomes the full name of OpenDocumentCommandInfo. The lookup searches
    ''' only the assembly that defines this instance's runtime type.
    ''' </summary>
    Public ReadOnly Property CommandType() As Type
        Get
            Dim commandNamespace As String = GetType(CommandInfo).Namespace
            Dim fullCommandName As String = String.Format("{0}.{1}Info", commandNamespace, _commandTypeName)
            ' The False argument makes an unknown name return Nothing instead of throwing, and the
            ' True argument ignores case, so "opendocumentcommand" also resolves.
            Return Me.[GetType].Assembly.GetType(fullCommandName, False, True)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when either name is missing or the type cannot be found. Otherwise it
    ''' returns the matching public instance property of the resolved command type.
    ''' </summary>
    Public ReadOnly Property [Property]() As System.Reflection.PropertyInfo
        Get
            ' Checked before calling CommandType so that a missing type name does not go into the
            ' reflection lookup.
            If _commandTypeName Is Nothing Then
                Return Nothing
            End If
            If String.IsNullOrEmpty(_propertyName) Then
                Return Nothing
            End If
            Dim arg As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public
            Dim cmdType As Type = Me.CommandType
            If cmdType Is Nothing Then
                Return Nothing
            End If
            Dim properties As System.Reflection.PropertyInfo() = cmdType.GetProperties(arg)
            ' Property names are compared ignoring case under the invariant culture, so "filename"
            ' finds FileName. FirstOrDefault yields Nothing when nothing matches.
            Return (From p As System.Reflection.PropertyInfo In properties
                    Where String.Equals(p.Name, _propertyName, StringComparison.InvariantCultureIgnoreCase)
                    Select p).FirstOrDefault()
        End Get
    End Property

    ''' <summary>
    ''' Joins type and property, e.g. "OpenDocumentCommand.FileName". String.Format prints a Nothing
    ''' part as empty text, giving "." when both are unset.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return String.Format("{0}.{1}", _commandTypeName, _propertyName)
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return _propertyValue
        End Get
    End Property


End Class

''' <summary>
''' Holds the file name of the active document as a result value in the Result category. ObjectName
''' is empty and Value returns whatever has been stored in FileName.
''' </summary>
<CommandType(CommandType.ReadFileName)>
<SelectionType(SelectionType.Document)>
<DataContract()>
Public Class ReadFileNameCommandInfo
    Inherits ModelingCommandInfo

    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Private _fileName As String
    <DisplayName("File name")>
    <Category("Result")>
    <DataMember()>
    <Description("File name of active document.")>
    Public Property [FileName]() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return _fileName
        End Get
    End Property

    ''' <summary>
    ''' Returns True for this command type whatever its state.
    ''' </summary>
    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns True for this command type, as does WaitUntilCompleted.
    ''' </summary>
    Public Overrides ReadOnly Property WriteValueToSource As Boolean
        Get
            Return True
        End Get
    End Property


End Class

''' <summary>
''' Same pattern as ReadFileNameCommandInfo, with the directory of the active document as the result
''' slot.
''' </summary>
<SelectionType(SelectionType.Document)>
<CommandType(CommandType.ReadDirectoryName)>
<DataContract()>
Public Class ReadDirectoryNameCommandInfo
    Inherits ModelingCommandInfo

    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Private _directoryName As String
    <Category("Result")>
    <Description("Directory name of active document.")>
    <DataMember()>
    <DisplayName("Directory name")>
    Public Property [DirectoryName]() As String
        Get
            Return _directoryName
        End Get
        Set(ByVal value As String)
            _directoryName = value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return _directoryName
        End Get
    End Property

    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property WriteValueToSource As Boolean
        Get
            Return True
        End Get
    End Property


End Class

''' <summary>
''' Holds the directory, prefix and suffix that its subclasses apply to file names through the two
''' protected helpers. These three values are serialized, and every effective name is derived from
''' them at the time it is read.
''' </summary>
<DataContract()>
Public MustInherit Class DocumentPrefixCommandInfo
    Inherits ModelingCommandInfo
    Protected Sub New()
    End Sub

    Private _prefix As String
    <DisplayName("File name prefix")>
    <Category("Behavior")>
    <DataMember()>
    <Description("Prefix to add to filename.")>
    Public Property FileNamePrefix() As String
        Get
            Return _prefix
        End Get
        Set(ByVal value As String)
            _prefix = value
        End Set
    End Property

    Private _suffix As String
    <Category("Behavior")>
    <Description("Suffix to add to filename.")>
    <DataMember()>
    <DisplayName("File name suffix")>
    Public Property FileNameSuffix() As String
        Get
            Return _suffix
        End Get
        Set(ByVal value As String)
            _suffix = value
        End Set
    End Property

    Private _directoryName As String
    <Category("Behavior")>
    <DisplayName("Directory Name")>
    <Description("Directory name to add to filename.")>
    <DataMember()>
    Public Property DirectoryName() As String
        Get
            Return _directoryName
        End Get
        Set(ByVal value As String)
            _directoryName = value
        End Set
    End Property

    ''' <summary>
    ''' Splits a component name at its last "-". The part before it becomes the file name, and the
    ''' dash and everything after it are kept. With prefix "A_", "Bracket-2" gives "A_Bracket-2".
    ''' </summary>
    Protected Function GetEffectiveComponentName(ByVal componentName As String) As String
        Dim sb As StringBuilder = New StringBuilder()
        ' LastIndexOf finds the final dash, so "Left-Bracket-2" keeps "Left-Bracket" as the name
        ' and "-2" as the suffix. A name with no dash throws ArgumentException.
        Dim idx As Integer = componentName.LastIndexOf("-"c)
        If idx < 0 Then
            Throw New ArgumentException(String.Format("Invalid component name: {0}", componentName))
        End If
        Dim fn As String = componentName.Substring(0, idx)
        ' GetFileName strips the directory and root that GetEffectiveFileName adds, so only the
        ' decorated bare name reaches the result.
        sb.Append(IO.Path.GetFileName(GetEffectiveFileName(fn)))
        ' Substring(idx) starts at the dash itself, so the separator is kept in the output.
        Dim suffix As String = componentName.Substring(idx)
        sb.Append(suffix)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds [Directory][own directory][prefix]name[suffix]extension and then roots it if needed.
    ''' With DirectoryName "C:\out", prefix "p_" and suffix "_s", "sub\part.sldprt" becomes
    ''' "C:\out\sub\p_part_s.sldprt".
    ''' </summary>
    Protected Function GetEffectiveFileName(ByVal fileName As String) As String
        Dim sb As StringBuilder = New StringBuilder()
        Dim dn As String = IO.Path.GetDirectoryName(fileName)
        ' The configured directory is used only when the name has no directory of its own or a
        ' relative one. For "D:\a\b.x" it is skipped, giving "D:\a\p_b_s.x".
        If (String.IsNullOrEmpty(dn) Or Not IO.Path.IsPathRooted(dn)) _
                AndAlso Not String.IsNullOrEmpty(_directoryName) Then
            sb.Append(_directoryName)
            ' A separator is added only if the configured directory lacks a trailing one, which
            ' avoids a doubled separator.
            If Not _directoryName.EndsWith(IO.Path.DirectorySeparatorChar) Then sb.Append(IO.Path.DirectorySeparatorChar)
        End If
        ' The name's own directory, relative or rooted, always follows and is always followed by a
        ' separator.
        If Not String.IsNullOrEmpty(dn) Then
            sb.Append(dn)
            sb.Append(IO.Path.DirectorySeparatorChar)
        End If
        If Not String.IsNullOrEmpty(FileNamePrefix) Then
            sb.Append(FileNamePrefix)
        End If
        ' The base name and extension are split apart so that prefix and suffix wrap the name but
        ' never the extension.
        sb.Append(IO.Path.GetFileNameWithoutExtension(fileName))
        If Not String.IsNullOrEmpty(FileNameSuffix) Then
            sb.Append(FileNameSuffix)
        End If
        sb.Append(IO.Path.GetExtension(fileName))
        ' Checks the assembled path, so a rooted DirectoryName or a rooted own directory leaves
        ' SourceInfo out entirely.
        If Not IO.Path.IsPathRooted(sb.ToString()) Then
            ' Only documents which are already open at connection start have a root
            ' So make sure document has rooted path - in case it is relative to root directory
            If Not SourceInfo.RootDirectoryName.EndsWith(IO.Path.DirectorySeparatorChar) Then
                ' The separator is inserted at position 0 first, so the root inserted next lands
                ' before it. With root "C:\jobs", "p_part.x" becomes "C:\jobs\p_part.x".
                sb.Insert(0, IO.Path.DirectorySeparatorChar)
            End If
            ' Make file name absolute by inserting path of root directory
            sb.Insert(0, SourceInfo.RootDirectoryName)
        End If
        Return sb.ToString()
    End Function
End Class

''' <summary>
''' Adds a stored FileName to the prefix rules, for commands that act on one document. ObjectName is
''' the raw FileName and Value is always Nothing.
''' </summary>
<DataContract()>
Public MustInherit Class DocumentCommandInfo
    Inherits DocumentPrefixCommandInfo
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Stores the raw name only. Decoration happens later, when EffectiveFileName is read.
    ''' </summary>
    Protected Sub New(ByVal fileName As String)
        _fileName = fileName
    End Sub


    Private _fileName As String
    <Description("File name of the document.")>
    <DataMember()>
    <DisplayName("File name")>
    <Category("Behavior")>
    Public Property [FileName]() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    ''' <summary>
    ''' Has no DataMember, so it is not serialized; it is recomputed from FileName and the current
    ''' prefix, suffix, directory and root on each read.
    ''' </summary>
    <Description("Actual filename used for the document.")>
    <DisplayName("Effective filename")>
    <Category("Behavior")>
    Public ReadOnly Property [EffectiveFileName]() As String
        Get
            Return GetEffectiveFileName(_fileName)
        End Get
    End Property

    ''' <summary>
    ''' Reports the raw name as typed, not the effective path shown by ToString.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return FileName
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Nothing
        End Get
    End Property

End Class

''' <summary>
''' Opens the document named by FileName. The constructor taking a name passes it to the base
''' unchanged.
''' </summary>
<SelectionType(Cad.SelectionType.Document Or Cad.SelectionType.Unknown)>
<DataContract()>
<CommandType(CommandType.Open)>
Public Class OpenDocumentCommandInfo
    Inherits DocumentCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Sub New(ByVal fileName As String)
        MyBase.New(fileName)
    End Sub


    ''' <summary>
    ''' Prints the effective name, so the text shows the decorated, rooted path, e.g. "Command 1:
    ''' Open C:\jobs\p_part.x".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Open {1}", _
            Index, EffectiveFileName)
    End Function
End Class

''' <summary>
''' Saves the active document under FileName, and its ToString likewise prints the effective,
''' decorated path.
''' </summary>
<SelectionType(Cad.SelectionType.Document Or Cad.SelectionType.Unknown)>
<DataContract()>
<CommandType(CommandType.SaveAs)>
Public Class SaveDocumentAsCommandInfo
    Inherits DocumentCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Sub New(ByVal fileName As String)
        MyBase.New(fileName)
    End Sub


    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Save document as {1}", _
            Index, EffectiveFileName)
    End Function
End Class

''' <summary>
''' Closes the document named by FileName. Its ToString prints the effective path, as the open and
''' save-as commands do.
''' </summary>
<SelectionType(Cad.SelectionType.Document Or Cad.SelectionType.Unknown)>
<DataContract()>
<CommandType(CommandType.Close)>
Public Class CloseDocumentCommandInfo
    Inherits DocumentCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Sub New(ByVal fileName As String)
        MyBase.New(fileName)
    End Sub


    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Close {1}", _
                             Index, EffectiveFileName)
    End Function

End Class


''' <summary>
''' Base of the Epdm commands. It adds the vault argument and inherits the prefix, suffix and
''' directory rules used by the effective-path properties below.
''' </summary>
<DataContract()>
Public MustInherit Class EpdmCommandInfo
    Inherits Cad.DocumentPrefixCommandInfo
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Tagged with CommandArgument name "vault"; it is passed along with the other arguments of
    ''' each subclass.
    ''' </summary>
    Private _Vault As String
    <DataMember()>
    <CommandArgument("vault")>
    Public Property Vault() As String
        Get
            Return Me._Vault
        End Get
        Set(ByVal value As String)
            Me._Vault = value
        End Set
    End Property

End Class


''' <summary>
''' Carries user name and password as the arguments "user" and "password", together with the vault
''' inherited from EpdmCommandInfo.
''' </summary>
<CommandType(CommandType.PdmLogin)>
<DataContract()>
<SelectionType(SelectionType.Document)>
Public Class EpdmLoginCommandInfo
    Inherits EpdmCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    ''' <summary>
    ''' Nothing rather than an empty string; in this respect it differs from the read-name and
    ''' keystroke commands.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the inherited GetCommandArgumentString result instead of a single field.
    ''' </summary>
    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    ''' <summary>
    ''' Stored and serialized as given, as a DataMember.
    ''' </summary>
    Private _UserName As String
    <CommandArgument("user")>
    <DataMember()>
    Public Property UserName() As String
        Get
            Return Me._UserName
        End Get
        Set(ByVal value As String)
            Me._UserName = value
        End Set
    End Property

    Private _Password As String
    <CommandArgument("password")>
    <DataMember()>
    Public Property Password() As String
        Get
            Return Me._Password
        End Get
        Set(ByVal value As String)
            Me._Password = value
        End Set
    End Property
End Class

''' <summary>
''' Inherits the login arguments unchanged; only the CommandType attribute differs. Its overrides
''' return the same values as the base class.
''' </summary>
<SelectionType(SelectionType.Document)> _
<DataContract()> _
<CommandType(CommandType.PdmLoginEx)> _
Public Class EpdmLoginExCommandInfo
    Inherits EpdmLoginCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

End Class


''' <summary>
''' Inherits the login arguments and the same ObjectName and Value behaviour as
''' EpdmLoginCommandInfo, under its own CommandType.
''' </summary>
<DataContract()>
<SelectionType(SelectionType.Document)>
<CommandType(CommandType.PdmLoginWindows)>
Public Class EpdmLoginWindowsCommandInfo
    Inherits EpdmLoginCommandInfo

    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property


End Class

''' <summary>
''' Adds the PDM path, which the file and folder subclasses share as a CommandArgument.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public MustInherit Class EpdmPathCommandInfo
    Inherits EpdmCommandInfo
    Protected Sub New()
    End Sub

    Private _PdmPath As String
    <CommandArgument()>
    <DataMember()>
    Public Property PdmPath() As String
        Get
            Return Me._PdmPath
        End Get
        Set(ByVal value As String)
            Me._PdmPath = value
        End Set
    End Property

End Class


''' <summary>
''' Has no members of its own. It groups commands whose PdmPath names a file, apart from the folder
''' commands.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public MustInherit Class EpdmFileCommandInfo
    Inherits EpdmPathCommandInfo
    Protected Sub New()
    End Sub


End Class


''' <summary>
''' Has no members of its own. It groups commands whose PdmPath names a folder.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public MustInherit Class EpdmFolderCommandInfo
    Inherits EpdmPathCommandInfo
    Protected Sub New()
    End Sub


End Class

''' <summary>
''' Checks in the single file at PdmPath with an optional comment. Both values are CommandArgument
''' properties.
''' </summary>
<DataContract()>
<SelectionType(Cad.SelectionType.Document Or Cad.SelectionType.Unknown)>
<CommandType(CommandType.PdmCheckInFile)>
Public Class EpdmCheckInFileCommandInfo
    Inherits EpdmFileCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    Private _Comment As String
    <CommandArgument()>
    <DataMember()>
    Public Property Comment() As String
        Get
            Return Me._Comment
        End Get
        Set(ByVal value As String)
            Me._Comment = value
        End Set
    End Property


    ''' <summary>
    ''' Applies GetEffectiveFileName to PdmPath, so the prefix, suffix, directory and root rules
    ''' shape this path too. "f.sldprt" with prefix "p_" and directory "C:\v" gives
    ''' "C:\v\p_f.sldprt".
    ''' </summary>
    <DisplayName("Effective pdm file name")>
    <Category("Behavior")>
    <Description("Actual filename used as pdm file path.")>
    Public ReadOnly Property [EffectivePdmPath]() As String
        Get
            Return GetEffectiveFileName(Me.PdmPath)
        End Get
    End Property

End Class


''' <summary>
''' Checks out the file at PdmPath; it has no arguments beyond the vault and path it inherits.
''' </summary>
<SelectionType(Cad.SelectionType.Document Or Cad.SelectionType.Unknown)>
<DataContract()>
<CommandType(CommandType.PdmCheckOutFile)>
Public Class EpdmCheckOutFileCommandInfo
    Inherits EpdmFileCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    ''' <summary>
    ''' Derived from PdmPath exactly as in the check-in command, and not serialized.
    ''' </summary>
    <Description("Actual filename used as pdm file path.")>
    <Category("Behavior")>
    <DisplayName("Effective pdm file name")>
    Public ReadOnly Property [EffectivePdmPath]() As String
        Get
            Return GetEffectiveFileName(Me.PdmPath)
        End Get
    End Property

End Class

''' <summary>
''' Checks in the files of the folder at PdmPath. A flag marked "subfolders" and a comment go along
''' as arguments.
''' </summary>
<DataContract()>
<SelectionType(SelectionType.Document)>
<CommandType(CommandType.PdmCheckInFiles)>
Public Class EpdmCheckInFilesCommandInfo
    Inherits EpdmFolderCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    ''' <summary>
    ''' Defaults to False when it is never set, because it is a Boolean field.
    ''' </summary>
    Private _IncludeSubfolders As Boolean
    <CommandArgument("subfolders")>
    <DataMember()>
    Public Property IncludeSubfolders() As Boolean
        Get
            Return Me._IncludeSubfolders
        End Get
        Set(ByVal value As Boolean)
            Me._IncludeSubfolders = value
        End Set
    End Property

    Private _Comment As String
    <CommandArgument()>
    <DataMember()>
    Public Property Comment() As String
        Get
            Return Me._Comment
        End Get
        Set(ByVal value As String)
            Me._Comment = value
        End Set
    End Property
End Class


''' <summary>
''' Mirrors the folder check-in command, with the same subfolder flag and comment arguments.
''' </summary>
<CommandType(CommandType.PdmCheckOutFiles)>
<DataContract()>
<SelectionType(Cad.SelectionType.Document Or Cad.SelectionType.Unknown)>
Public Class EpdmCheckOutFilesCommandInfo
    Inherits EpdmFolderCommandInfo

    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    Private _IncludeSubfolders As Boolean
    <CommandArgument("subfolders")>
    <DataMember()>
    Public Property IncludeSubfolders() As Boolean
        Get
            Return Me._IncludeSubfolders
        End Get
        Set(ByVal value As Boolean)
            Me._IncludeSubfolders = value
        End Set
    End Property

    Private _Comment As String
    <DataMember()>
    <CommandArgument()>
    Public Property Comment() As String
        Get
            Return Me._Comment
        End Get
        Set(ByVal value As String)
            Me._Comment = value
        End Set
    End Property

End Class


''' <summary>
''' Creates the folder given by the inherited PdmPath; it adds no arguments of its own.
''' </summary>
<SelectionType(SelectionType.Document)>
<CommandType(CommandType.PdmCreateFolder)>
Public Class EpdmCreateFolderCommandInfo
    Inherits EpdmFolderCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

End Class

''' <summary>
''' Adds the file at SourcePath into the vault at PdmPath. Source and target are separate arguments.
''' </summary>
<DataContract()>
<SelectionType(Cad.SelectionType.Document Or Cad.SelectionType.Unknown)>
<CommandType(CommandType.PdmAddFile)>
Public Class EpdmAddFileCommandInfo
    Inherits EpdmFileCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    Private _SourcePath As String
    <CommandArgument("sourcePath")>
    <DataMember()>
    Public Property SourcePath() As String
        Get
            Return Me._SourcePath
        End Get
        Set(ByVal value As String)
            Me._SourcePath = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same decoration rules as the effective PDM path. "part.x" with suffix "_s" and no
    ''' directory becomes "&lt;root&gt;\part_s.x".
    ''' </summary>
    <Category("Behavior")>
    <Description("Actual filename used as source file path.")>
    <DisplayName("Effective source file name")>
    Public ReadOnly Property [EffectiveSourcePath]() As String
        Get
            Return GetEffectiveFileName(Me.SourcePath)
        End Get
    End Property

End Class


''' <summary>
''' Adds files from SourcePath into the folder at PdmPath, optionally with subfolders and limited by
''' filters.
''' </summary>
<DataContract()>
<CommandType(CommandType.PdmAddFiles)>
<SelectionType(SelectionType.Document)>
Public Class EpdmAddFilesCommandInfo
    Inherits EpdmFolderCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    Private _SourcePath As String
    <DataMember()>
    <CommandArgument()>
    Public Property SourcePath() As String
        Get
            Return Me._SourcePath
        End Get
        Set(ByVal value As String)
            Me._SourcePath = value
        End Set
    End Property

    Private _IncludeSubfolders As Boolean
    <CommandArgument("subfolders")>
    <DataMember()>
    Public Property IncludeSubfolders() As Boolean
        Get
            Return Me._IncludeSubfolders
        End Get
        Set(ByVal value As Boolean)
            Me._IncludeSubfolders = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as an IEnumerable of text. It is neither copied nor checked, and Nothing is allowed by
    ''' the setter.
    ''' </summary>
    Private _Filters As IEnumerable(Of String)
    <CommandArgument("filters")>
    <DataMember()>
    Public Property Filters() As IEnumerable(Of String)
        Get
            Return Me._Filters
        End Get
        Set(ByVal value As IEnumerable(Of String))
            Me._Filters = value
        End Set
    End Property

End Class


''' <summary>
''' Sets several variables on the folder at PdmPath from a name-to-value dictionary passed as the
''' "variables" argument.
''' </summary>
<DataContract()>
<SelectionType(SelectionType.Document)>
<CommandType(CommandType.PdmSetFolderVariables)>
Public Class EpdmSetFolderVariablesCommandInfo
    Inherits EpdmFolderCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    Private _Variables As IDictionary(Of String, String)
    <CommandArgument("variables")>
    <DataMember()>
    Public Property Variables() As IDictionary(Of String, String)
        Get
            Return Me._Variables
        End Get
        Set(ByVal value As IDictionary(Of String, String))
            Me._Variables = value
        End Set
    End Property


End Class

''' <summary>
''' Sets one folder variable. Its name and value are the "variable" and "value" arguments.
''' </summary>
<SelectionType(SelectionType.Document)>
<DataContract()>
<CommandType(CommandType.PdmSetFolderVariable)>
Public Class EpdmSetFolderVariableCommandInfo
    Inherits EpdmFolderCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    Private _VariableName As String
    <DataMember()>
    <CommandArgument("variable")>
    Public Property VariableName() As String
        Get
            Return Me._VariableName
        End Get
        Set(ByVal value As String)
            Me._VariableName = value
        End Set
    End Property

    Private _VariableValue As String
    <DataMember()>
    <CommandArgument("value")>
    Public Property VariableValue() As String
        Get
            Return Me._VariableValue
        End Get
        Set(ByVal value As String)
            Me._VariableValue = value
        End Set
    End Property

End Class

''' <summary>
''' Sets one variable on the file at PdmPath. AllConfigurations chooses whether the write is meant
''' for all configurations.
''' </summary>
<SelectionType(Cad.SelectionType.Document Or Cad.SelectionType.Unknown)>
<CommandType(CommandType.PdmSetFileVariable)>
<DataContract()>
Public Class EpdmSetFileVariableCommandInfo
    Inherits EpdmFileCommandInfo
    ''' <summary>
    ''' Sets AllConfigurations to False explicitly; this is also the Boolean default.
    ''' </summary>
    Public Sub New()
        ' Constructor needed for Serialization-Deserialization
        Me.AllConfigurations = False
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    Private _VariableName As String
    <DataMember()>
    <CommandArgument("variable")>
    Public Property VariableName() As String
        Get
            Return Me._VariableName
        End Get
        Set(ByVal value As String)
            Me._VariableName = value
        End Set
    End Property

    Private _VariableValue As String
    <CommandArgument("value")>
    <DataMember()>
    Public Property VariableValue() As String
        Get
            Return Me._VariableValue
        End Get
        Set(ByVal value As String)
            Me._VariableValue = value
        End Set
    End Property

    Private _AllConfigurations As Boolean
    <DataMember()>
    <CommandArgument()>
    Public Property AllConfigurations() As Boolean
        Get
            Return Me._AllConfigurations
        End Get
        Set(value As Boolean)
            Me._AllConfigurations = value
        End Set
    End Property

    ''' <summary>
    ''' Derived from PdmPath with the prefix, suffix, directory and root rules, and never
    ''' serialized.
    ''' </summary>
    <Description("Actual filename used as pdm file path.")>
    <DisplayName("Effective pdm file name")>
    <Category("Behavior")>
    Public ReadOnly Property [EffectivePdmPath]() As String
        Get
            Return GetEffectiveFileName(Me.PdmPath)
        End Get
    End Property

End Class

''' <summary>
''' Dictionary form of the file variable command. It has the same AllConfigurations flag but no
''' effective-path property.
''' </summary>
<SelectionType(Cad.SelectionType.Document Or Cad.SelectionType.Unknown)>
<CommandType(CommandType.PdmSetFileVariables)>
<DataContract()>
Public Class EpdmSetFileVariablesCommandInfo
    Inherits EpdmFileCommandInfo

    Public Sub New()
        ' Constructor needed for Serialization-Deserialization
        Me.AllConfigurations = False
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    Private _Variables As IDictionary(Of String, String)
    <DataMember()>
    <CommandArgument()>
    Public Property Variables() As IDictionary(Of String, String)
        Get
            Return Me._Variables
        End Get
        Set(ByVal value As IDictionary(Of String, String))
            Me._Variables = value
        End Set
    End Property

    Private _AllConfigurations As Boolean
    <CommandArgument()>
    <DataMember()>
    Public Property AllConfigurations() As Boolean
        Get
            Return Me._AllConfigurations
        End Get
        Set(value As Boolean)
            _AllConfigurations = value
        End Set
    End Property

End Class

''' <summary>
''' Runs the template named by TemplateName against the folder at PdmPath; the name goes out as the
''' "template" argument.
''' </summary>
<SelectionType(SelectionType.Document)>
<CommandType(CommandType.PdmExecuteTemplate)>
<DataContract()>
Public Class EpdmExecuteTemplateCommandInfo
    Inherits EpdmFolderCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Me.GetCommandArgumentString()
        End Get
    End Property

    Private _TemplateName As String
    <DataMember()>
    <CommandArgument("template")>
    Public Property TemplateName() As String
        Get
            Return Me._TemplateName
        End Get
        Set(ByVal value As String)
            Me._TemplateName = value
        End Set
    End Property

End Class

''' <summary>
''' Common base for the non-run commands in this file. It adds nothing to CommandInfo besides the
''' DataContract attribute and a protected constructor.
''' </summary>
<DataContract()>
Public MustInherit Class ModelingCommandInfo
    Inherits CommandInfo
    Protected Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

End Class


''' <summary>
''' Carries a keystroke string. Value returns it as stored and ObjectName is empty.
''' </summary>
<DataContract()>
<CommandType(CommandType.SendKeys)>
Public Class SendKeysCommandInfo
    Inherits ModelingCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    ''' <summary>
    ''' Stores the keystrokes as given, without parsing or validating them.
    ''' </summary>
    Public Sub New(ByVal keystrokes As String)
        _keystrokes = keystrokes
    End Sub

    Private _keystrokes As String
    <DataMember()>
    Public Property Keystrokes() As String
        Get
            Return _keystrokes
        End Get
        Set(ByVal value As String)
            _keystrokes = value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _keystrokes
        End Get
    End Property

    ''' <summary>
    ''' Prints the index and the raw keystrokes, e.g. "Command 5: SendKeys, keystrokes= abc".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: SendKeys, keystrokes= {1}", _
                            Index, Keystrokes)
    End Function
End Class

''' <summary>
''' Names a stored view of the document. Value returns the view name and ObjectName is empty.
''' </summary>
<DataContract()>
<SelectionType(SelectionType.Document)>
<CommandType(CommandType.Orientation)>
Public Class ShowNamedViewCommandInfo
    Inherits ModelingCommandInfo
    Public Sub New()
        ' Empty Constructor needed for Serialization-Deserialization
    End Sub

    Public Sub New(ByVal viewName As String)
        _viewName = viewName
    End Sub

    Private _viewName As String
    <DataMember()>
    Public Property ViewName() As String
        Get
            Return _viewName
        End Get
        Set(ByVal value As String)
            _viewName = value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _viewName
        End Get
    End Property

    ''' <summary>
    ''' The view name is printed after the label "Force=", e.g. "Command 2: ShowNamedView, Force=
    ''' Front".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: ShowNamedView, Force= {1}", _
                             Index, _
                             ViewName)
    End Function

End Class
