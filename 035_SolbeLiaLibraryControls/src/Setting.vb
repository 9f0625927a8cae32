' Defines the editable options shown in a prompt. A non-generic base carries the prompt text, a
' key and change notification. A generic base stores a typed value and raises PropertyChanged for
' "Value" only when that value changes. Each typed subclass shadows Value with a property routed
' through GetValue and SetValue, so bindings on Value see updates. ListSetting keeps a plain
' auto-property instead, and LabelSetting has no value.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports SolbeLia.ObveVik.Activities

Public MustInherit Class SettingBase
    Implements Api.IPromptOption
    Implements INotifyPropertyChanged


    Public Property Prompt As String Implements Api.IPromptOption.Prompt
    Public Property Key As String Implements Api.IPromptOption.Key

    Protected Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub



    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class

Public MustInherit Class SettingBase(Of T)
    Inherits SettingBase

    Private _value As T
    Protected Sub SetValue(value As T)
        ' Two Nothing values count as equal, so no event is raised; for value types such as
        ' Boolean or Integer this check is never true.
        If _value Is Nothing And value Is Nothing Then Return

        ' A Nothing old value always counts as a change; otherwise Equals decides, so 5 to 5
        ' raises nothing and 5 to 6 raises "Value".
        If _value Is Nothing OrElse Not _value.Equals(value) Then
            Me._value = value
            ' The name is passed explicitly because CallerMemberName would otherwise supply
            ' "SetValue".
            OnPropertyChanged("Value")
        End If
    End Sub

    Protected Function GetValue() As T
        Return Me._value
    End Function
End Class

Public Class ListSetting
    Inherits SettingBase(Of Object)
    Implements Api.IListOption


    Public Property IsEditable As Boolean Implements Api.ICustomListOption.IsEditable
    Public Property Items As New List(Of Api.ListOptionItem) Implements Api.IListOption.Items
    ''' <summary>
    ''' Shadows the base with a plain auto-property, so setting it raises no PropertyChanged and
    ''' bypasses the stored base value.
    ''' </summary>
    Public Shadows Property Value As Api.ListOptionItem Implements Api.IListOption.Value
    Public Property TextValue As String Implements Api.ICustomListOption.TextValue

End Class

Public Class LabelSetting
    Inherits SettingBase
    Implements Api.ILabelOption

End Class

Public Class BooleanSetting
    Inherits SettingBase(Of Boolean)
    Implements Api.IBooleanOption

    Public Shadows Property Value As Boolean Implements Api.IBooleanOption.Value
        Get
            Return GetValue()
        End Get
        Set(value As Boolean)
            SetValue(value)
        End Set
    End Property
End Class

Public Class StringListSetting
    Inherits SettingBase(Of String)
    Implements Api.IStringListOption

    Public Shadows Property Value As String Implements Api.IStringListOption.Value
        Get
            Return GetValue()
        End Get
        Set(value As String)
            SetValue(value)
        End Set
    End Property
    ''' <summary>
    ''' A plain property that sits outside the change-notifying Value path.
    ''' </summary>
    Public Property Height As Integer Implements Api.IStringListOption.Height

End Class

Public Class StringSetting
    Inherits SettingBase(Of String)
    Implements Api.IStringOption

    Public Shadows Property Value As String Implements Api.IStringOption.Value
        Get
            Return GetValue()
        End Get
        Set(value As String)
            SetValue(value)
        End Set
    End Property
End Class

Public Class IntegerSetting
    Inherits SettingBase(Of Integer)
    Implements Api.IIntegerOption

    Public Shadows Property Value As Integer Implements Api.IIntegerOption.Value
        Get
            Return GetValue()
        End Get
        Set(value As Integer)
            SetValue(value)
        End Set
    End Property
End Class

Public Class DirectorySetting
    Inherits SettingBase(Of IO.DirectoryInfo)
    Implements Api.IDirectoryOption

    Public Shadows Property Value As IO.DirectoryInfo Implements Api.IDirectoryOption.Value
        Get
            Return GetValue()
        End Get
        Set(value As IO.DirectoryInfo)
            SetValue(value)
        End Set
    End Property
End Class

Public Class FileSetting
    Inherits SettingBase(Of IO.FileInfo)
    Implements Api.IFileOption

    Public Shadows Property Value As IO.FileInfo Implements Api.IFileOption.Value
        Get
            Return GetValue()
        End Get
        Set(value As IO.FileInfo)
            Dim oldValue = GetValue()
            ' Treats paths that differ only in case as the same file, so "C:\Data\a.txt" replacing
            ' "c:\data\A.TXT" raises no change; both null checks run before AndAlso compares the
            ' names.
            If oldValue IsNot Nothing And value IsNot Nothing AndAlso String.Equals(oldValue.FullName, value.FullName, StringComparison.InvariantCultureIgnoreCase) Then Return

            SetValue(value)
        End Set
    End Property
End Class
