' Abstract command engine that acts as the command factory and keeps state shared by every command
' it runs. Properties marked with ObjectHandleAttribute pass objects between commands through a
' handle table keyed by the upper-cased text of another property. GetHandles publishes Reference
' values into that table, and PrepareHandles later copies them into commands that ask for the same
' key, removing Get entries and queuing them for disposal. SetDefaultValue commands, executed
' through the implementation CreateCommand builds, register defaults that ApplyDefaultValues
' writes onto later commands of a matching type. Subclasses supply the document context service
' and RunTasks, and raise lifecycle events through the protected On methods.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports System.Threading.Tasks

Public MustInherit Class CommandEngineBase : Implements ICommandFactory
    ''' <summary>
    ''' Keys are upper-cased with the invariant culture, so handle names differing only in case
    ''' share one entry, and the newest value stored under a key replaces the older one.
    ''' </summary>
    Private ReadOnly _objectHandles As Dictionary(Of String, Object)
    ''' <summary>
    ''' Holds objects taken out of the handle table by Get properties until DisposeHandles disposes
    ''' them.
    ''' </summary>
    Private ReadOnly _disposees As List(Of IDisposable)
    ''' <summary>
    ''' Kept in registration order with no duplicate check, so when two defaults target the same
    ''' property, the later one is set last and wins.
    ''' </summary>
    Private ReadOnly _defaultValues As List(Of SetDefaultValueCommand)

    Public MustOverride ReadOnly Property DocumentContextService As IDocumentContextService
    Public MustOverride Function RunTasks(ByVal token As CancellationToken) As Task()

    Protected Sub New()
        _objectHandles = New Dictionary(Of String, Object)
        _disposees = New List(Of IDisposable)
        _defaultValues = New List(Of SetDefaultValueCommand)
    End Sub

    ''' <summary>
    ''' Each event is raised only through its protected overridable On method, so an override that
    ''' skips the base call suppresses that event.
    ''' </summary>
    Public Event NewCommand As EventHandler(Of CommandEventArgs)
    Protected Overridable Sub OnNewCommand(ByVal args As CommandEventArgs)
        RaiseEvent NewCommand(Me, args)
    End Sub

    Public Event CommandExecuting As EventHandler(Of CommandEventArgs)
    Protected Overridable Sub OnCommandExecuting(ByVal args As CommandEventArgs)
        RaiseEvent CommandExecuting(Me, args)
    End Sub

    Public Event CommandExecuted As EventHandler(Of CommandEventArgs)
    Protected Overridable Sub OnCommandExecuted(ByVal args As CommandEventArgs)
        RaiseEvent CommandExecuted(Me, args)
    End Sub

    Public Event CommandCompleted As EventHandler(Of CommandEventArgs)
    Protected Overridable Sub OnCommandCompleted(ByVal args As CommandEventArgs)
        RaiseEvent CommandCompleted(Me, args)
    End Sub

    Public Event CommandFailed As EventHandler(Of CommandFailedEventArgs)
    Protected Overridable Sub OnCommandFailed(ByVal args As CommandFailedEventArgs)
        RaiseEvent CommandFailed(Me, args)
    End Sub

    Public Event ConnectionFailed As EventHandler(Of ConnectionFailedEventArgs)
    Protected Overridable Sub OnConnectionFailed(ByVal args As ConnectionFailedEventArgs)
        RaiseEvent ConnectionFailed(Me, args)
    End Sub

    Public Event Started As EventHandler(Of EventArgs)
    Protected Overridable Sub OnStarted(ByVal args As EventArgs)
        RaiseEvent Started(Me, args)
    End Sub

    Public Event Completed As EventHandler(Of CommandEngineCompletedEventArgs)
    Protected Overridable Sub OnCompleted(ByVal args As CommandEngineCompletedEventArgs)
        RaiseEvent Completed(Me, args)
    End Sub

    Public Event UnhandledException As EventHandler(Of UnhandledExceptionEventArgs)
    Protected Overridable Sub OnUnhandledException(ByVal args As UnhandledExceptionEventArgs)
        RaiseEvent UnhandledException(Me, args)
    End Sub

    ''' <summary>
    ''' Disposes the queued Get values first and then every IDisposable still in the handle table,
    ''' then empties both so the engine holds no handles afterwards. Values that are not IDisposable
    ''' are simply dropped.
    ''' </summary>
    Public Sub DisposeHandles()
        For Each _disposee In _disposees
            _disposee.Dispose()
        Next
        _disposees.Clear()
        ' The table is cleared only after this loop because changing a dictionary while
        ' enumerating its Keys throws.
        For Each name In _objectHandles.Keys
            Dim disp = TryCast(_objectHandles(name), IDisposable)
            If disp IsNot Nothing Then disp.Dispose()
        Next
        _objectHandles.Clear()
    End Sub

    ''' <summary>
    ''' Publishes objects from a finished command. For each public property carrying a Reference
    ''' ObjectHandleAttribute, it reads the String property named by HandlePropertyName, upper-cases
    ''' its text as the key and stores the marked property's current value. Properties whose handle
    ''' property is not a String are skipped. For example, key properties holding "Part1" and later
    ''' "PART1" both map to "PART1", so the second value replaces the first.
    ''' </summary>
    Public Sub GetHandles(ByVal info As Command)
        Dim properties = info.GetType().GetProperties()
        For Each propertyInfo In properties
            For Each attribute In propertyInfo.GetCustomAttributes()
                Dim objectHandleAttribute = TryCast(attribute, ObjectHandleAttribute)
                If objectHandleAttribute IsNot Nothing Then
                    If objectHandleAttribute.HandleType = ObjectHandleType.Reference Then
                        Dim handlePropertyInfo = info.GetType().GetProperty(objectHandleAttribute.HandlePropertyName)
                        If handlePropertyInfo.PropertyType Is GetType(String) Then
                            Dim handleKey = Convert.ToString(handlePropertyInfo.GetValue(info), CultureInfo.InvariantCulture).ToUpperInvariant()
                            Dim handleValue = propertyInfo.GetValue(info)
                            ' When a key is replaced, the earlier object leaves the table without
                            ' being disposed.
                            If Not _objectHandles.ContainsKey(handleKey) Then
                                _objectHandles.Add(handleKey, handleValue)
                            Else
                                _objectHandles(handleKey) = handleValue
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Fills a command's handle properties before it runs, the reverse of GetHandles. Reference and
    ''' Get properties receive the stored object when their key exists and are left unchanged when
    ''' it does not. Get also removes the entry and hands disposal to DisposeHandles. For example,
    ''' after one command publishes under "PART1", a Get property keyed "part1" receives the object,
    ''' and a later request for "PART1" finds nothing.
    ''' </summary>
    Public Sub PrepareHandles(ByVal info As Command)
        Dim properties = info.GetType().GetProperties()
        For Each propertyInfo In properties
            For Each attribute In propertyInfo.GetCustomAttributes()
                Dim objectHandleAttribute = TryCast(attribute, ObjectHandleAttribute)
                If objectHandleAttribute IsNot Nothing Then
                    If objectHandleAttribute.HandleType = ObjectHandleType.Reference Or objectHandleAttribute.HandleType = ObjectHandleType.Get Then
                        Dim handlePropertyInfo = info.GetType().GetProperty(objectHandleAttribute.HandlePropertyName)
                        If handlePropertyInfo.PropertyType Is GetType(String) Then
                            Dim handleKey = Convert.ToString(handlePropertyInfo.GetValue(info), CultureInfo.InvariantCulture).ToUpperInvariant()
                            If _objectHandles.ContainsKey(handleKey) Then
                                Dim value = _objectHandles(handleKey)
                                If objectHandleAttribute.HandleType = ObjectHandleType.Get Then
                                    _objectHandles.Remove(handleKey)
                                    Dim d = TryCast(value, IDisposable)
                                    If d IsNot Nothing Then _disposees.Add(d)
                                End If
                                ' Runs after the removal, which deletes only the table entry, so
                                ' the Get property still receives the value.
                                propertyInfo.SetValue(info, value)
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Uses an exact type match, so subclasses of SetDefaultValueCommand are not handled here.
    ''' Every other command yields Nothing, which derived engines can replace by overriding this
    ''' method.
    ''' </summary>
    Public Overridable Function CreateCommand(ByVal info As Command) As CommandImplementation Implements ICommandFactory.CreateCommand
        If info.GetType() Is GetType(SetDefaultValueCommand) Then
            Return New SetDefaultValueCommandImplementation(DirectCast(info, SetDefaultValueCommand), Me)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies every registered default whose CommandType is the command's own type or a base or
    ''' interface of it. Nullable properties convert to their underlying type, because
    ''' Convert.ChangeType cannot target Nullable(Of T) directly. For example, "5" aimed at an
    ''' Integer? property becomes the Integer 5. Enum values are parsed by name with case-sensitive
    ''' matching, and other values convert using the current culture. A conversion failure throws
    ''' out of the loop and leaves the earlier defaults already set.
    ''' </summary>
    Public Sub ApplyDefaultValues(ByVal info As Command)
        For Each defaultValue In _defaultValues.Where(Function(v) v.CommandType.IsAssignableFrom(info.GetType()))
            Dim value As Object = Nothing
            Dim valueType = defaultValue.Property.PropertyType
            If valueType.IsGenericType AndAlso valueType.GetGenericTypeDefinition() Is GetType(Nullable(Of )) Then
                valueType = valueType.GenericTypeArguments.First()
                value = Convert.ChangeType(defaultValue.Value, valueType)
            ElseIf valueType.IsEnum Then
                value = [Enum].Parse(valueType, Convert.ToString(defaultValue.Value, CultureInfo.InvariantCulture))
            Else
                value = Convert.ChangeType(defaultValue.Value, valueType)
            End If
            defaultValue.Property.SetValue(info, value)
        Next
    End Sub

    ''' <summary>
    ''' Friend, so only code in this assembly, such as SetDefaultValueCommandImplementation, can
    ''' register defaults.
    ''' </summary>
    Friend Sub SetDefaultValue(ByVal info As SetDefaultValueCommand)
        _defaultValues.Add(info)
    End Sub
End Class
