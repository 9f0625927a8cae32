Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.Serialization


''' <summary>
'''  Represents a command used to set defualt value of another command. This command is guarantee to be processed.
''' </summary>
''' <remarks>If such command is available and another command of the same type is used, the property value of the other commands is set to value specified in this command.</remarks>
<DataContract, CommandType(SolbeLia.Interfaces.Cad.CommandType.SetDefault), SelectionType(SelectionType.Unknown)>
Public Class SetDefaultValueCommand
    Inherits JobExecutionCommand

    ''' <summary>
    '''  Creates new instance of <see cref="SetDefaultValueCommand" /> class. 
    ''' </summary>
    Public Sub New()

    End Sub

    Private _commandTypeName As String
    ''' <summary>
    ''' Gets or sets name of the type of the command which shall receive new defualt value.
    ''' </summary>
    <DataMember, CommandArgument(), Category("Behavior"), DisplayName("Command type name")>
    <Description("Type of command to wich default value should be set.")>
    Public Property CommandTypeName() As String
        Get
            Return _commandTypeName
        End Get
        Set(value As String)
            _commandTypeName = value
        End Set
    End Property
    Private _propertyName As String
    ''' <summary>
    ''' Gets or sets value indicating the name of the property whose value shall be changed.
    ''' </summary>
    <DataMember, CommandArgument(), Category("Behavior"), DisplayName("Property name")>
    <Description("Name of property which should be set.")>
    Public Property PropertyName() As String
        Get
            Return _propertyName
        End Get
        Set(value As String)
            _propertyName = value
        End Set
    End Property

    Private _propertyValue As Object
    ''' <summary>
    ''' Gets or sets value indicating new value of the parameter specified by <see cref="PropertyName"/>.
    ''' </summary>
    <DataMember, CommandArgument(), Value(True), Category("Behavior"), DisplayName("Property value")>
    <Description("New value of the property.")>
    Public Property PropertyValue() As Object
        Get
            Return _propertyValue
        End Get
        Set(value As Object)
            _propertyValue = value
        End Set
    End Property


    ''' <summary>
    ''' Get effective type of the command.
    ''' </summary>
    Public ReadOnly Property CommandType As Type
        Get
            ' Inside this class the name CommandType refers to this property, so the enum has
            ' to be written with its namespace. Lookup covers only this assembly and the
            ' namespace of Command.
            Dim baseClass As Type = GetType(Command)
            ' Expects a bare class name: "OpenDocumentCommand" becomes
            ' "SolbeLia.Interfaces.Cad.OpenDocumentCommand"; a name carrying its own namespace
            ' gets the prefix twice.
            Dim commandTypeNameWithNamespace As String = String.Format("{0}.{1}", baseClass.Namespace, _commandTypeName)
            ' Case is ignored, and a missing type yields Nothing instead of an exception.
            Return Me.GetType().Assembly.GetType(commandTypeNameWithNamespace, False, True)
        End Get
    End Property

    ''' <summary>
    ''' Gets effective property of command.
    ''' </summary>
    Public ReadOnly Property [Property] As PropertyInfo
        Get
            ' Nothing is returned when the type name is null, the property name is empty or
            ' the type is not found.
            If Me._commandTypeName Is Nothing Then
                Return Nothing
            ElseIf String.IsNullOrEmpty(_propertyName) Then
                Return Nothing
            ElseIf CommandType Is Nothing Then
                Return Nothing
            Else
                ' Only public instance properties are matched, ignoring case; with no match
                ' FirstOrDefault gives Nothing.
                Return CommandType.GetProperties(BindingFlags.Instance Or BindingFlags.Public).Where(Function(p) String.Equals(p.Name, _propertyName, StringComparison.InvariantCultureIgnoreCase)).Select(Function(p) p).FirstOrDefault()
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName() As String
        Get
            ' Unset names format as empty strings, so a fresh instance reports ".".
            Return String.Format("{0}.{1}", _commandTypeName, _propertyName)
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _propertyValue
        End Get
    End Property


    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property

End Class
