' Defines the basis for job commands: a type converter that turns an exception into its message
' text, a serializable record of where in an Excel workbook a command came from, and the abstract
' Command class. The Command constructor copies DefaultValue attributes into properties by
' reflection. Timestamps kept in nullable fields feed the ExecutionTime, CompletionTime and
' TotalTime durations, which stay Nothing until both ends are set. GetCommandArgumentString
' collects the properties marked with CommandArgumentAttribute into either a sorted
' "name=value;..." string or a single bare value, and ObjectName and ToString are built on it.
' Shared helpers map a Command-derived Type to its serialization names and list the
' Command-derived types in the assembly.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel
Imports System.Reflection
Imports System.ComponentModel.Design
Imports System.Text
Imports System.Runtime.Serialization
Imports System.IO

#Region "ExceptionMessageConverter"

''' <summary>
''' Converts Exception objects to its message string.
''' </summary>
Public Class ExceptionMessageConverter
    Inherits TypeConverter

    ''' <summary>
    ''' Determines if converting from specified source type is supported by this converter.
    ''' </summary>
    ''' <param name="context">Descriptor context.</param>
    ''' <param name="sourceType">Type of source object to convert.</param>
    ''' <returns>True if supported, False if not.</returns>
    Public Overrides Function CanConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, sourceType As System.Type) As Boolean
        ' IsAssignableFrom also accepts derived types, so every Exception subclass is reported as
        ' convertible; other source types get the base converter's answer.
        If GetType(Exception).IsAssignableFrom(sourceType) Then Return True
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    ''' <summary>
    ''' Converts the object to a string.
    ''' </summary>
    ''' <param name="context">Descriptor context.</param>
    ''' <param name="culture">Culture info.</param>
    ''' <param name="value">Object to convert.</param>
    ''' <returns>String value</returns>
    Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
        ' Only the Message text is kept, so the stack trace and inner exceptions are dropped; the
        ' value is expected to be an Exception, as CanConvertFrom advertises.
        Return DirectCast(value, Exception).Message
    End Function

End Class

#End Region

#Region "ExcelCommandSourceInfo"

<DataContract>
Partial Public Class ExcelCommandSourceInfo
    Inherits CommandSourceInfo

    ''' <summary>
    ''' Each DataMember property is written when a DataContractSerializer serializes this record;
    ''' the workbook path and range addresses are plain strings and are not checked here.
    ''' </summary>
    <DataMember>
    Public Property WorkbookName As String

    <DataMember>
    Public Property WorkbookPath As String

    <DataMember>
    Public Property WorksheetName As String

    <DataMember>
    Public Property CommandRangeAddress As String

    <DataMember>
    Public Property ObjectRangeAddress As String

    <DataMember>
    Public Property StatusRangeAddress As String

    <DataMember>
    Public Property CommentRangeAddress As String

    <DataMember>
    Public Property ValueRangeAddress As String

    ''' <summary>
    ''' Rooted names are returned unchanged; relative names are appended to RootDirectoryName with
    ''' the platform separator, e.g. "data.xlsx" under root "C:\Jobs" gives "C:\Jobs\data.xlsx". A
    ''' root that already ends in a separator yields a doubled separator.
    ''' </summary>
    Public Overrides Function GetAbsolutePathFor(fileName As String) As String
        If Path.IsPathRooted(fileName) Then
            Return fileName
        End If
        Return RootDirectoryName & Path.DirectorySeparatorChar & fileName
    End Function

End Class

#End Region

''' <summary>
''' Represents an operation that performs a task in a Job.
''' </summary>
Partial Public MustInherit Class Command
    Implements INotifyPropertyChanged

#Region "Constructor"

    ''' <summary>
    ''' Represents an operation that performs a task in a Job.
    ''' </summary>
    Protected Sub New()
        MyBase.New()

        ' Initialize default values from decorated properties
        For Each prop As PropertyInfo In Me.GetType.GetProperties()

            ' This runs in the base constructor, before any field initialisers of a derived class,
            ' so a derived initialiser for the same property overwrites the value set here.
            Dim defaultValueAttribute As DefaultValueAttribute = prop.GetCustomAttribute(Of DefaultValueAttribute)()
            If defaultValueAttribute IsNot Nothing Then
                ' SetValue needs a writable property and an attribute value of a compatible type;
                ' for example, DefaultValue(0) on a Double property fails here rather than being
                ' converted.
                prop.SetValue(Me, defaultValueAttribute.Value)
            End If

        Next
    End Sub

#End Region

#Region "Properties"

#Region "Engine"

    ''' <summary>
    ''' Not a DataMember, so it is not serialized with the command and must be assigned again after
    ''' loading.
    ''' </summary>
    Public Property Engine As CommandEngineBase

#End Region

#Region "StopOnError"

    Private _stopOnError As Boolean

    ''' <summary>
    ''' CommandArgumentAttribute makes this property one of the entries gathered by
    ''' GetCommandArgumentString; Category, DisplayName and Description only affect how a property
    ''' grid presents it.
    ''' </summary>
    <DataMember()>
    <CommandArgumentAttribute(True)>
    <Category("Execution")>
    <DisplayName("Stop on error")>
    <Description("Stop job execution if error occurs during this command.")>
    Public Property StopOnError() As Boolean
        Get
            Return _stopOnError
        End Get
        Set(ByVal value As Boolean)
            _stopOnError = value
        End Set
    End Property

#End Region

#Region "IgnoreErrors"

    Private _ignoreErrors As Boolean

    <DataMember()>
    <CommandArgumentAttribute(True)>
    <Category("Execution")>
    <DisplayName("Ignore errors")>
    <Description("Ignore errors caused by this command.")>
    Public Property IgnoreErrors() As Boolean
        Get
            Return _ignoreErrors
        End Get
        Set(ByVal value As Boolean)
            _ignoreErrors = value
        End Set
    End Property

#End Region

#Region "Timeout"

    ''' <summary>
    ''' Zero unless set or defaulted; nothing in this class enforces a range or acts on the value.
    ''' </summary>
    Private _timeout As Integer

    <DataMember>
    <CommandArgumentAttribute(True)>
    <Category("Execution")>
    <DisplayName("Execution timeout")>
    <Description("Time in milliseconds to wait for command to be executed.")>
    Public Property Timeout As Integer
        Get
            Return _timeout
        End Get
        Set(ByVal value As Integer)
            _timeout = value
        End Set
    End Property

#End Region

#Region "WaitTime"

    Private _waitTime As Integer
    ''' <summary>
    ''' The argument name is taken from the property, PostExecutionWaitTime, not from this field,
    ''' unless CommandArgumentAttribute supplies an ArgumentName.
    ''' </summary>
    <DataMember>
    <CommandArgumentAttribute(True)>
    <Category("Execution")>
    <DisplayName("Post execution wait time")>
    <Description("Time in milliseconds to wait after executing this command.")>
    Public Property PostExecutionWaitTime As Integer
        Get
            Return _waitTime
        End Get
        Set(ByVal value As Integer)
            _waitTime = value
        End Set
    End Property
#End Region

#Region "IsDisabled"

    Private _isDisabled As Boolean

    ''' <summary>
    ''' If set to True, skip execution of this command.
    ''' </summary>
    <DataMember()>
    <CommandArgumentAttribute(True)>
    <Category("Execution")>
    <DisplayName("Is disabled")>
    <Description("If set to True, skip execution of this command.")>
    Public Property IsDisabled() As Boolean
        Get
            Return _isDisabled
        End Get
        Set(ByVal value As Boolean)
            _isDisabled = value
        End Set
    End Property

#End Region

#Region "JobId"

    Private _jobId As Guid

    ''' <summary>
    ''' ReadOnly(True) only stops editing in a property grid; the public setter, the constructor's
    ''' default copying and serialization can still assign it.
    ''' </summary>
    <DataMember>
    <CommandArgumentAttribute(True)>
    <Category("Identification")>
    <DisplayName("Job id")>
    <Description("Id of related AWS Job.")>
    <[ReadOnly](True)>
    Public Property JobId As Guid
        Get
            Return _jobId
        End Get
        Set(ByVal value As Guid)
            _jobId = value
        End Set
    End Property

#End Region

#Region "Index"

    ''' <summary>
    ''' Index has no CommandArgumentAttribute, so it never appears in the argument string, but
    ''' ToString prints it first.
    ''' </summary>
    Private _index As Integer

    ''' <summary>
    ''' Index of the command within a job.
    ''' </summary>
    <DataMember()>
    <Category("Identification")>
    <DisplayName("Index")>
    <Description("Indicates execution order of the command.")>
    <[ReadOnly](True)>
    Public Property Index() As Integer
        Get
            Return _index
        End Get
        Set(ByVal value As Integer)
            _index = value
        End Set
    End Property

#End Region

#Region "Id"

    ''' <summary>
    ''' Every new instance gets a fresh Guid. When a DataContractSerializer rebuilds the object,
    ''' initialisers and constructors are not run, so the Id then comes only from the serialized
    ''' data.
    ''' </summary>
    Private _id As Guid = Guid.NewGuid

    ''' <summary>
    ''' Unique id for this command.
    ''' </summary>
    <DataMember()>
    <Category("Identification")>
    <DisplayName("Id")>
    <Description("Unique id for this command. ")>
    <[ReadOnly](True)>
    Public Property Id() As Guid
        Get
            Return _id
        End Get
        Set(ByVal value As Guid)
            _id = value
        End Set
    End Property

#End Region

#Region "State"

    ''' <summary>
    ''' New commands start as Pending.
    ''' </summary>
    Private _state As CommandState = CommandState.Pending

    <DataMember()>
    <Category("Execution")>
    <DisplayName("State")>
    <Description("Indicates the execution status of the command.")>
    <[ReadOnly](True)>
    Public Property State() As CommandState
        Get
            Return _state
        End Get
        Set(ByVal value As CommandState)
            _state = value
        End Set
    End Property

#End Region

#Region "Comment"

    Private _comment As String

    <DataMember()>
    <Category("Misc")>
    <DisplayName("Comment")>
    <Description("Displays the comment written for this command.")>
    <[ReadOnly](True)>
    Public Property Comment() As String
        Get
            Return _comment
        End Get
        Set(ByVal value As String)
            _comment = value
        End Set
    End Property

#End Region

#Region "SourceInfo"

    Private _sourceInfo As CommandSourceInfo

    <Browsable(False)>
    <DataMember()>
    Public Property SourceInfo As CommandSourceInfo
        Get
            Return _sourceInfo
        End Get
        Set(ByVal value As CommandSourceInfo)
            _sourceInfo = value
        End Set
    End Property

#End Region

#Region "DateJobStarted"

    ''' <summary>
    ''' These timestamps stay Nothing until the code running the job assigns them; the duration
    ''' properties below depend on them.
    ''' </summary>
    Private _dateJobStarted As DateTime?

    ''' <summary>
    ''' Indicates time when current job started.
    ''' </summary>
    <DataMember()>
    <Category("Execution")>
    <DisplayName("Time job started")>
    <Description("Indicates time when current job started.")>
    <[ReadOnly](True)>
    Public Property DateJobStarted As Nullable(Of DateTime)
        Get
            Return _dateJobStarted
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _dateJobStarted = value
        End Set
    End Property

#End Region

#Region "DateCreated"

    Private _dateCreated As DateTime?

    ''' <summary>
    ''' Indicates time when this command was created.
    ''' </summary>
    <DataMember()>
    <Category("Execution")>
    <DisplayName("Time command created")>
    <Description("Indicates time when this command was created.")>
    <[ReadOnly](True)>
    Public Property DateCreated As Nullable(Of DateTime)
        Get
            Return _dateCreated
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _dateCreated = value
        End Set
    End Property

#End Region

#Region "DateStarted"

    Private _dateStarted As DateTime?

    ''' <summary>
    ''' Indicates time when this command started executing.
    ''' </summary>
    <DataMember()>
    <Category("Execution")>
    <DisplayName("Time command started")>
    <Description("Indicates time when this command started executing.")>
    <[ReadOnly](True)>
    Public Property DateStarted As Nullable(Of DateTime)
        Get
            Return _dateStarted
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _dateStarted = value
        End Set
    End Property

#End Region

#Region "DateExecuted"

    Private _dateExecuted As DateTime?

    ''' <summary>
    ''' Indicates time when this command was executed.
    ''' </summary>
    <DataMember()>
    <Category("Execution")>
    <DisplayName("Time command executed")>
    <Description("Indicates time when this command was executed.")>
    <[ReadOnly](True)>
    Public Property DateExecuted As Nullable(Of DateTime)
        Get
            Return _dateExecuted
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _dateExecuted = value
        End Set
    End Property

#End Region

#Region "DateCompleted"

    Private _dateCompleted As DateTime?

    ''' <summary>
    ''' Indicates time when this command was completed.
    ''' </summary>
    <DataMember()>
    <Category("Execution")>
    <DisplayName("Time command completed")>
    <Description("Indicates time when this command was completed.")>
    <[ReadOnly](True)>
    Public Property DateCompleted As Nullable(Of DateTime)
        Get
            Return _dateCompleted
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _dateCompleted = value
        End Set
    End Property

#End Region

#Region "ExecutionTime"

    ''' <summary>
    ''' Indicates time passed during execution of the command.
    ''' </summary>
    <Category("Execution")>
    <DisplayName("Execution time")>
    <Description("Time elapsed during execution of this command.")>
    Public ReadOnly Property ExecutionTime As Nullable(Of TimeSpan)
        Get
            ' ExecutionTime, CompletionTime and TotalTime have no DataMember, so they are
            ' recomputed from the stored timestamps. No ordering is checked: a started time of
            ' 10:00:00 and an executed time of 10:00:02.5 give 2.5 seconds, and reversed times
            ' give a negative span.
            If _dateStarted.HasValue = False Then Return Nothing
            If _dateExecuted.HasValue = False Then Return Nothing
            Return _dateExecuted.Value - _dateStarted.Value
        End Get
    End Property

#End Region

#Region "CompletionTime"

    ''' <summary>
    ''' Indicates time passed during execution of the command.
    ''' </summary>
    <Category("Execution")>
    <DisplayName("Completion time")>
    <Description("Total time elapsed during execution of this command.")>
    Public ReadOnly Property CompletionTime As Nullable(Of TimeSpan)
        Get
            ' Measured from creation rather than start, so any time spent waiting before execution
            ' is included.
            If _dateCreated.HasValue = False Then Return Nothing
            If _dateCompleted.HasValue = False Then Return Nothing
            Return _dateCompleted.Value - _dateCreated.Value
        End Get
    End Property

#End Region

#Region "TotalTime"

    ''' <summary>
    ''' Total time passed from start of the job.
    ''' </summary>
    <Category("Execution")>
    <DisplayName("Total time")>
    <Description("Total time from start of job to completion of this command.")>
    Public ReadOnly Property TotalTime As Nullable(Of TimeSpan)
        Get
            ' Measured from job start, so the durations of the commands that ran earlier in the
            ' job are included.
            If Not _dateJobStarted.HasValue Then Return Nothing
            If Not _dateCompleted.HasValue Then Return Nothing
            Return _dateCompleted.Value - _dateJobStarted.Value
        End Get
    End Property

#End Region

#Region "WaitUntilCompleted"

    ''' <summary>
    ''' The base returns False; derived commands override these flags to opt in. Browsable(False)
    ''' keeps them out of the property grid.
    ''' </summary>
    <Browsable(False)>
    Public Overridable ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region "WriteValueToSource"

    <Browsable(False)>
    Public Overridable ReadOnly Property WriteValueToSource As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region "WriteValueToComment"

    <Browsable(False)>
    Public Overridable ReadOnly Property WriteValueToComment As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region "WriteListsToSource"

    <Browsable(False)>
    Public Overridable ReadOnly Property WriteListsToSource As Boolean
        Get
            ' This reflection scan runs on every read and returns True at the first property whose
            ' ListPropertyNameAttribute is of the Write kind.
            For Each prop As PropertyInfo In Me.GetType.GetProperties()
                Dim attr As ListPropertyNameAttribute = prop.GetCustomAttribute(Of ListPropertyNameAttribute)()
                If attr Is Nothing Then Continue For
                If attr.ListPropertyType = ListPropertyType.Write Then Return True
            Next
            Return False
        End Get
    End Property

#End Region

#Region "TypeName"

    ''' <summary>
    ''' Unknown marks "not resolved yet"; the first read of TypeName replaces it with the
    ''' attribute's value and caches it.
    ''' </summary>
    Private _commandType As CommandType = CommandType.Unknown

    ''' <summary>
    ''' Name of the command type, used for serialization.
    ''' </summary>
    Public ReadOnly Property TypeName As String
        Get
            If (_commandType = CommandType.Unknown) Then
                ' With inherit set to True, a default CommandTypeAttribute on a base class also
                ' counts. The type or one of its ancestors must carry one with IsDefault set,
                ' because attribute is used without a Nothing check.
                Dim attributes() = Me.GetType.GetCustomAttributes(GetType(CommandTypeAttribute), True)
                Dim attribute As CommandTypeAttribute = attributes.Where(Function(a) DirectCast(a, CommandTypeAttribute).IsDefault) _
                    .Select(Of CommandTypeAttribute)(Function(a) DirectCast(a, CommandTypeAttribute)).FirstOrDefault()
                _commandType = attribute.CommandType
            End If
            Return _commandType.ToString()
        End Get
    End Property

#End Region

#Region "ObjectName"

    <Browsable(False)>
    Public Overridable ReadOnly Property ObjectName As String
        Get
            ' This is the bare value when exactly one argument remains and it carries
            ' ObjectNameAttribute; otherwise it is the full sorted name=value list.
            Return GetCommandArgumentString(CommandArgumentStringType.ObjectName)
        End Get
    End Property

#End Region

#Region "Exception"

    ''' <summary>
    ''' Not a DataMember, so failure details are lost when the command is serialized.
    ''' </summary>
    Private _exception As Exception

    <Category("Execution")>
    <DisplayName("Exception")>
    <Description("Contains exception information if command has failed.")>
    Public Property Exception As Exception
        Get
            Return _exception
        End Get
        Set(ByVal value As Exception)
            _exception = value
        End Set
    End Property

#End Region

#Region "DisplayName"

    <Browsable(False)>
    Public Overridable ReadOnly Property DisplayName As String
        Get
            ' Defaults to the runtime class name of the concrete command.
            Return Me.GetType.Name
        End Get
    End Property

#End Region

#Region "Value"

    ''' <summary>
    ''' Each concrete command supplies this; ToString prints it in parentheses.
    ''' </summary>
    <Browsable(False)>
    Public MustOverride ReadOnly Property Value As Object

#End Region

#End Region

#Region "CommandArgumentStringType"

    ''' <summary>
    ''' Indicates which part of the command to get string of.
    ''' </summary>
    Protected Enum CommandArgumentStringType
        ''' <summary>
        ''' Selects which marker attribute, ValueAttribute or ObjectNameAttribute, lets
        ''' GetCommandArgumentString return a single bare value.
        ''' </summary>
        Value
        ObjectName
    End Enum

#End Region

#Region "GetCommandArgumentString"

    ''' <summary>
    ''' Gets a String containing command arguments, their names and values.
    ''' </summary>
    ''' <returns>String composed of arguments.</returns>
    Protected Function GetCommandArgumentString(argumentType As CommandArgumentStringType,
                                                Optional excludeProperties As String() = Nothing) As String

        'Gather arguments value
        Dim argumentValues As New Dictionary(Of PropertyInfo, KeyValuePair(Of String, String))
        ' GetProperties() returns public properties only, so a CommandArgumentAttribute on a
        ' non-public property is never seen.
        For Each prop As PropertyInfo In Me.GetType.GetProperties()

            'Get specific decoration to enlist that argument
            Dim att As CommandArgumentAttribute = prop.GetCustomAttribute(Of CommandArgumentAttribute)()

            'Skip if attribute not set 
            If att Is Nothing Then Continue For

            'Skip if argument has already been added
            If argumentValues.ContainsKey(prop) Then Continue For

            ' The value is read through the getter, so any logic in an overridden property runs
            ' here.
            Dim propValue As Object = prop.GetValue(Me)
            Dim omit As Boolean = False

            'Omit empty value
            If Not att Is Nothing AndAlso att.OmitDefaultValue = True Then
                ' With OmitDefaultValue set, a value type is dropped when it equals its
                ' DefaultValue, or its CLR default if it has none; for example, a Timeout of 0
                ' with no DefaultValue is left out, and so is a Boolean False.
                If prop.PropertyType.IsValueType Then

                    'Value types not having Default value attribute are omitted if equal to the default value for that type.
                    Dim defaultValue As Object = Nothing
                    Dim defaultValueAtt As DefaultValueAttribute = prop.GetCustomAttribute(Of DefaultValueAttribute)()
                    If defaultValueAtt Is Nothing Then
                        ' For Nullable types this yields Nothing, so an unset nullable property is
                        ' omitted.
                        defaultValue = Activator.CreateInstance(prop.PropertyType)
                    Else
                        defaultValue = defaultValueAtt.Value
                    End If
                    ' Equals compares the boxed values including their types, so DefaultValue(0)
                    ' (an Integer) never matches a Long property that holds 0.
                    If Object.Equals(propValue, defaultValue) Then omit = True

                ElseIf prop.PropertyType Is GetType(String) Then

                    'String Default value attribute are omitted if null or empty.
                    If String.IsNullOrEmpty(propValue) Then omit = True

                Else

                    'Reference types are omitted if nothing.
                    If propValue Is Nothing Then omit = True

                End If

            End If

            'Get name for argument
            Dim propName As String = prop.Name
            ' A non-blank ArgumentName replaces the property name, both in the output and in the
            ' exclusion check below.
            If Not String.IsNullOrWhiteSpace(att.ArgumentName) Then
                propName = att.ArgumentName
            End If

            'Omit property if specified to be excluded
            If Not excludeProperties Is Nothing AndAlso excludeProperties.Where(Function(p) String.Equals(p.ToUpperInvariant(), propName.ToUpperInvariant(), StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault IsNot Nothing Then omit = True

            ' Exclusion matches the final argument name without regard to case, so "timeout" drops
            ' "Timeout". Excluded arguments do not count toward the single-argument rule below.
            If omit Then Continue For

            'Add argument
            If propValue Is Nothing Then
                ' A Nothing that was not omitted is written as "Name=" with an empty value.
                argumentValues.Add(prop, New KeyValuePair(Of String, String)(propName, String.Empty))
            Else
                ' ToString uses the current culture, so numbers and dates can be formatted
                ' differently on different machines.
                argumentValues.Add(prop, New KeyValuePair(Of String, String)(propName, propValue.ToString()))
            End If

        Next

        'Return only value if requested and value is decorated as such.
        If argumentValues.Count = 1 Then
            ' A bare value is returned only when exactly one argument survives and it has the
            ' attribute that matches the request; for example, a single ValueAttribute argument
            ' "Path" with the value "a.txt" returns "a.txt" rather than "Path=a.txt".
            If argumentType = CommandArgumentStringType.Value Then
                If argumentValues.First.Key.GetCustomAttribute(Of ValueAttribute)() IsNot Nothing Then
                    Return argumentValues.First.Value.Value
                End If
            Else
                ' The ObjectName request needs ObjectNameAttribute on the single remaining
                ' argument; if that is missing, the full list below is returned instead.
                If argumentValues.First.Key.GetCustomAttribute(Of ObjectNameAttribute)() IsNot Nothing Then
                    Return argumentValues.First.Value.Value
                End If
            End If
        End If

        'Return all arguments ordered by name so result is always predictable 
        Dim argumentString As New System.Text.StringBuilder()
        ' Arguments are sorted by name, so IgnoreErrors=True and StopOnError=True always come out
        ' as "IgnoreErrors=True;StopOnError=True". Names and values are written without escaping.
        Dim enumerator As IEnumerator(Of KeyValuePair(Of PropertyInfo, KeyValuePair(Of String, String))) = (From kvp As KeyValuePair(Of PropertyInfo, KeyValuePair(Of String, String)) In argumentValues Order By kvp.Value.Key).GetEnumerator()
        If enumerator.MoveNext() Then
            Do
                argumentString.Append(enumerator.Current.Value.Key)
                argumentString.Append("=")
                argumentString.Append(enumerator.Current.Value.Value)
                ' The separator goes only between pairs, with none at the end; an empty argument
                ' set gives an empty string.
                If Not enumerator.MoveNext() Then Exit Do
                argumentString.Append(";")
            Loop
        End If
        Return argumentString.ToString()

    End Function

#End Region

#Region "INotifyPropertyChanged"

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Protected Sub OnPropertyChanged(ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Derived classes call this to notify listeners; the property setters here assign their
        ' fields without raising it.
        RaiseEvent PropertyChanged(Me, e)
    End Sub

#End Region

#Region "GetCommandTypeName"

    ''' <summary>
    ''' Gets name of the command type to be used for serialization.
    ''' </summary>
    ''' <param name="commandType">Command type.</param>
    Public Shared Function GetCommandTypeName(ByVal commandType As Type) As String
        ' IsAssignableFrom returns False for Nothing, so a Nothing type also ends in the
        ' InvalidOperationException.
        If Not GetType(Command).IsAssignableFrom(commandType) Then

            Throw New InvalidOperationException("Type is not derived from Command.")

        End If
        Return commandType.Name
    End Function

#End Region

#Region "GetLegacyCommandTypeName"

    ''' <summary>
    ''' Gets legacy name of the command type to be used for serialization.
    ''' </summary>
    ''' <param name="commandType">Command type.</param>
    Public Shared Function GetLegacyCommandTypeName(ByVal commandType As Type) As String
        If Not GetType(Command).IsAssignableFrom(commandType) Then

            Throw New InvalidOperationException("Type is not derived from Command.")

        End If
        ' Unlike TypeName, inherit is False here, so only attributes declared on the type itself
        ' count; without a default one, the plain class name is used.
        Dim attributes() = commandType.GetCustomAttributes(GetType(CommandTypeAttribute), False)
        Dim attribute As CommandTypeAttribute = attributes.Where(Function(a) DirectCast(a, CommandTypeAttribute).IsDefault) _
            .Select(Of CommandTypeAttribute)(Function(a) DirectCast(a, CommandTypeAttribute)).FirstOrDefault()
        If attribute Is Nothing Then Return GetCommandTypeName(commandType)
        Return attribute.CommandType.ToString()
    End Function

#End Region

#Region "ToString"

    Public Overrides Function ToString() As String
        ' Format is "Index: TypeName ObjectName (Value)". It reads TypeName, so it carries the
        ' same need for a default CommandTypeAttribute.
        Return String.Format("{0}: {1} {2} ({3})", Me.Index, Me.TypeName, Me.ObjectName, Me.Value)
    End Function

#End Region

#Region "Parse"

    ''' <summary>
    ''' A no-op hook that derived commands override to interpret their own data.
    ''' </summary>
    Public Overridable Sub Parse()
    End Sub

#End Region

    ''' <summary>
    ''' Gets all command types defined in this assembly.
    ''' </summary>
    Public Shared Iterator Function AllCommandTypes() As IEnumerable(Of Type)

        ' Command itself and any abstract subclasses pass this test too, so callers that
        ' instantiate the results must skip abstract types. The lazy iterator scans the assembly
        ' only when it is enumerated.
        For Each t As Type In GetType(Command).Assembly.GetTypes()
            If GetType(Command).IsAssignableFrom(t) Then
                Yield t
            End If
        Next

    End Function

End Class
