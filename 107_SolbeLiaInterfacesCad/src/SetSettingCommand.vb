Imports System.ComponentModel
Imports System.Runtime.Serialization


''' <summary>
'''  Represents a command used to modify defined settings. 
''' </summary>
<CommandType(CommandType.SetSetting), SelectionType(SelectionType.Unknown)>
Public Class SetSettingCommand
    Inherits JobExecutionCommand

    ''' <summary>
    '''  Creates new instance of <see cref="SetSettingCommand" /> class. 
    ''' </summary>
    Public Sub New()
    End Sub

    Private _settingName As String
    ''' <summary>
    ''' Gets or sets value indicating the name of the setting whose value shall be changed.
    ''' </summary>
    <DataMember, CommandArgument(), ObjectName(True), Category("Behavior"), DisplayName("Setting name")>
    <Description("Name of setting to set.")>
    Public Property SettingName() As String
        Get
            Return _settingName
        End Get
        Set(value As String)
            _settingName = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object, so any kind of value is accepted and stored as given, null included;
    ''' nothing here checks it against the setting.
    ''' </summary>
    Private _settingValue As Object
    ''' <summary>
    ''' Gets or sets value indicating new value of the setting specified by <see cref="SettingName"/>.
    ''' </summary>
    <DataMember, CommandArgument(), Value(True), Category("Behavior"), DisplayName("Setting value")>
    <Description("New value of the setting.")>
    Public Property SettingValue() As Object
        Get
            Return _settingValue
        End Get
        Set(value As Object)
            _settingValue = value
        End Set
    End Property

    ''' <summary>
    ''' ObjectName and Value return the setting name and value, the members marked by the
    ''' ObjectName and Value attributes.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName() As String
        Get
            Return SettingName
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return SettingValue
        End Get
    End Property
End Class
