Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

''' <summary>
'''     Provides a command presenter for the run Excel macro command.
''' </summary>
Public Class RunExcelMacroCommandEditor
    Inherits TypedCommandEditorPresenter(Of RunExcelMacroCommand)

    ''' <summary>
    '''     Creates a command presenter instance.
    ''' </summary>
    ''' <param name="commandPresenter">The owning command presenter.</param>
    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

    ''' <summary>
    '''     Gets or sets the name of the VBA module.
    ''' </summary>
    ''' <value>The name of the module.</value>
    Public Property ModuleName As String
        Get
            Return _moduleName
        End Get
        Set
            _moduleName = Value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ModuleName)))
        End Set
    End Property

    ''' <summary>
    '''     Gets or sets the name of the macro method.
    ''' </summary>
    ''' <value>The name of the macro method.</value>
    Public Property MethodName As String
        Get
            Return _methodName
        End Get
        Set
            _methodName = Value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(MethodName)))
        End Set
    End Property

    ''' <summary>
    '''     Writes the control values into the current command instance.
    ''' </summary>
    Protected Overrides Sub UpdateCommand()
        MyBase.UpdateCommand()
        ' With no module, only the bare method name is stored, so it never gains a leading
        ' dot.
        If String.IsNullOrEmpty(_moduleName) Then
            Command.MethodName = _methodName
        Else
            ' For example, "Module1" and "Run" give "Module1.Run". Activate splits this back
            ' at the first dot.
            Command.MethodName = $"{_moduleName}.{_methodName}"
        End If
    End Sub

    ''' <summary>
    '''     Reads the command part values into the control values.
    ''' </summary>
    ''' <param name="readDataFromModel">Indicates that the reader is asked to read data from the model.</param>
    Public Overrides Sub Activate(readDataFromModel As Boolean)
        MyBase.Activate(readDataFromModel)
        Dim fullMethodName As String = Command.MethodName
        ' Null is replaced only for the dot search. When there is no dot, _methodName still
        ' takes Command.MethodName and can stay Nothing.
        If fullMethodName Is Nothing Then
            fullMethodName = String.Empty
        End If
        ' The split is at the first dot. For example, "Book.Module1.Run" gives module "Book"
        ' and method "Module1.Run". The value ".Run" gives an empty module and method "Run".
        Dim moduleNameSeparatorIndex As Integer = fullMethodName.IndexOf("."c)
        If moduleNameSeparatorIndex >= 0 Then
            _moduleName = Command.MethodName.Substring(0, moduleNameSeparatorIndex)
            _methodName = Command.MethodName.Substring(moduleNameSeparatorIndex + 1)
        Else
            _moduleName = String.Empty
            _methodName = Command.MethodName
        End If
        ' Both fields are set before either notification is raised, so a bound view never sees
        ' half a split.
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ModuleName)))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(MethodName)))
    End Sub

    ''' <summary>
    '''     Holds the user entered module name.
    ''' </summary>
    Private _moduleName As String

    ''' <summary>
    '''     Holds the user entered macro method name.
    ''' </summary>
    Private _methodName As String
End Class
