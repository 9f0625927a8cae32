Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.Serialization

Partial Public MustInherit Class CommandInfo

    Protected Sub New()
    End Sub

    <DataMember()>
    <Category("Identification")>
    <DisplayName("Index")>
    <[ReadOnly](True)>
    Public Property Index As Integer

    <Browsable(False)>
    <DataMember()>
    Public Property SourceInfo As CommandSourceInfo

    <Browsable(False)>
    Public Overridable ReadOnly Property ObjectName As String
        Get
            Return GetCommandArgumentString()
        End Get
    End Property

    <Browsable(False)>
    Public MustOverride ReadOnly Property Value As Object

    <Browsable(False)>
    Public Overridable ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return False
        End Get
    End Property

    <Browsable(False)>
    Public Overridable ReadOnly Property WriteValueToSource As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The command arguments as "Name=value;..." ordered by name.
    ''' </summary>
    Protected Function GetCommandArgumentString() As String
        Dim arguments As New SortedDictionary(Of String, String)
        For Each prop As PropertyInfo In Me.GetType.GetProperties()
            Dim att As CommandArgumentAttribute = prop.GetCustomAttribute(Of CommandArgumentAttribute)()
            If att Is Nothing Then Continue For
            Dim name As String = If(String.IsNullOrWhiteSpace(att.ArgumentName), prop.Name, att.ArgumentName)
            Dim propValue As Object = prop.GetValue(Me)
            arguments(name) = If(propValue Is Nothing, String.Empty, propValue.ToString())
        Next
        Return String.Join(";", arguments.Select(Function(kvp) kvp.Key & "=" & kvp.Value))
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

End Class
