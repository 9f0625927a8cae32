' Defines document commands that switch graphics updating, plus one that sends keystrokes.
' SetGraphicsUpdateCommand carries the on/off choice in EnableUpdates and reports it as its value.
' Its two hidden subclasses register their own command types and report an empty value and fixed
' ToString text; neither reads EnableUpdates. SendKeysCommand stores a keystroke string, names no
' object and reports the keystrokes as its value.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Common

''' <summary>
''' Set graphics update.
''' </summary>

<DataContract()>
<CommandType(CommandType.SetGraphicsUpdate)>
<SelectionType(SelectionType.Document)>
Public Class SetGraphicsUpdateCommand

    Inherits ModelingCommand


#Region " Declarations "

    ''' <summary>
    ''' False by default, and returned boxed as Value.
    ''' </summary>
    Private _enableUpdates As Boolean

#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Enable update of model view graphics.
    ''' </summary>
    ''' 
    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    Public Property EnableUpdates As Boolean
        Get
            Return _enableUpdates
        End Get
        Set(value As Boolean)
            _enableUpdates = value
        End Set
    End Property


    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _enableUpdates
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return $"Command {Me.Index}: SetGraphicsUpdate {_enableUpdates}"
    End Function


#End Region ' Public interface

End Class

''' <summary>
''' Disable graphics update.
''' </summary>

<DataContract()>
<CommandType(CommandType.DisableGraphicsUpdate, IsHidden:=True)>
<SelectionType(SelectionType.Document)>
Public Class DisableGraphicsUpdateCommand

    Inherits SetGraphicsUpdateCommand


#Region " Declarations "


#End Region ' Declarations


#Region " Public interface "

    ''' <summary>
    ''' Leaves the inherited EnableUpdates at False; nothing in this class sets it.
    ''' </summary>
    Public Sub New()
    End Sub


    Public Overrides ReadOnly Property Value() As Object
        Get
            ' An empty string replaces the inherited Boolean value.
            Return String.Empty
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return $"Command {Me.Index}: DisableGraphicsUpdate"
    End Function


#End Region ' Public interface

End Class


''' <summary>
''' Enable graphics update.
''' </summary>

<DataContract()>
<CommandType(CommandType.EnableGraphicsUpdate, IsHidden:=True)>
<SelectionType(SelectionType.Document)>
Public Class EnableGraphicsUpdateCommand

    Inherits SetGraphicsUpdateCommand


#Region " Declarations "


#End Region ' Declarations


#Region " Public interface "

    ''' <summary>
    ''' Like the disable command, leaves the inherited EnableUpdates at False.
    ''' </summary>
    Public Sub New()
    End Sub


    Public Overrides ReadOnly Property Value() As Object
        Get
            ' An empty string replaces the inherited Boolean value, as in
            ' DisableGraphicsUpdateCommand.
            Return String.Empty
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return $"Command {Me.Index}: EnableGraphicsUpdate"
    End Function


#End Region ' Public interface

End Class


''' <summary>
''' Send keys to modeling application.
''' </summary>

<DataContract()>
<CommandType(CommandType.SendKeys, IsHidden:=True)>
Public Class SendKeysCommand

    Inherits ModelingCommand


#Region " Declarations "

    ''' <summary>
    ''' Nothing until set through the property or the constructor.
    ''' </summary>
    Private _keystrokes As String

#End Region ' Declarations


#Region " Public interface "

    Public Sub New()
    End Sub


    Public Sub New(keystrokes As String)
        Me._keystrokes = keystrokes
    End Sub


    <DataMember()>
    <CommandArgument()>
    <Value(True)>
    Public Property Keystrokes As String
        Get
            Return _keystrokes
        End Get
        Set(value As String)
            _keystrokes = value
        End Set
    End Property


    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Returns an empty string, so the command names no object.
            Return String.Empty
        End Get
    End Property


    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _keystrokes
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return $"Command {Me.Index}: SendKeys, keystrokes= {Me.Keystrokes}"
    End Function


#End Region ' Public interface

End Class
