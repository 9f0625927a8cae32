Imports System.Runtime.Serialization

''' <summary>
'''  Represents a command used to run given Visual Basic for Applications procedure as macro. 
''' </summary>
<DataContract, CommandType(CommandType.Run), SelectionType(SelectionType.Unknown)>
Public Class RunSolidWorksMacroCommand
    Inherits RunCommand


    ''' <summary>
    '''  Creates new instance of the <see cref="RunSolidWorksMacroCommand" /> class. 
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    '''  Creates new instance of the <see cref="RunSolidWorksMacroCommand" /> class with given program path, macro name and 
    '''  module name.
    ''' </summary>
    ''' <param name="pathToMacroFile">Path to macro file.</param>
    ''' <param name="moduleAndMethodName">Name of the module and method containing macro code.</param>
    Public Sub New(pathToMacroFile As String, moduleAndMethodName As String)
        ' A null or empty name falls back to module "main" and method "main".
        If String.IsNullOrEmpty(moduleAndMethodName) Then
            Me._methodName = "main"
            Me._moduleName = "main"
        Else
            ' The first dot splits: "Module1.Main" gives module "Module1" and method "Main",
            ' and "A.B.C" gives module "A" and method "B.C". A name without a dot throws.
            Dim separatorIndex As Integer = moduleAndMethodName.IndexOf(".")
            If separatorIndex < 0 Then
                Throw New ParsingCommandFailedException("Failed to parse RunSolidWorksMacroCommand: module and method name are invalid.")
            Else
                ' A leading or trailing dot yields an empty module or method name without an
                ' error.
                Me._moduleName = moduleAndMethodName.Substring(0, separatorIndex)
                Me._methodName = moduleAndMethodName.Substring(separatorIndex + 1)
            End If
        End If
        Me._pathToMacroFile = pathToMacroFile
    End Sub

    Private _pathToMacroFile As String
    ''' <summary>
    '''  Gets or sets path to macro file.
    ''' </summary>
    <DataMember()>
    Public Property PathToMacroFile() As String
        Get
            Return Me._pathToMacroFile
        End Get
        Set(value As String)
            Me._pathToMacroFile = value
        End Set
    End Property

    Private _moduleName As String
    ''' <summary>
    '''  Gets or sets name of the module.
    ''' </summary>
    <DataMember()>
    Public Property ModuleName() As String
        Get
            Return Me._moduleName
        End Get
        Set(value As String)
            Me._moduleName = value
        End Set
    End Property

    Private _methodName As String
    ''' <summary>
    '''  Gets or sets name of the method which shall be invoked in module.
    ''' </summary>
    <DataMember()>
    Public Property MethodName() As String
        Get
            Return Me._methodName
        End Get
        Set(value As String)
            Me._methodName = value
        End Set
    End Property

    ''' <summary>
    '''  Gets path to the macro file.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _pathToMacroFile
        End Get
    End Property

    ''' <summary>
    '''  Gets full name of the macro method.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            ' With a null or empty module only the method is returned, so ".Run" parses to the
            ' Value "Run".
            If String.IsNullOrEmpty(Me._moduleName) Then
                Return Me._methodName
            End If
            Return String.Format("{0}.{1}", Me._moduleName, Me._methodName)
        End Get
    End Property

    ''' <summary>
    '''  Gets string representation of the instance of <see cref="RunSolidWorksMacroCommand" />.
    ''' </summary>
    ''' <returns>String in format "Run &lt;path&gt;".</returns>
    Public Overrides Function ToString() As String
        ' Unlike Value, this always prints the dot, even for an empty module; after the
        ' parameterless constructor both names are null.
        Return $"Command {Index}: Run SolidWorks macro {ModuleName}.{MethodName} in {PathToMacroFile}"
    End Function
End Class
