<System.Runtime.Serialization.DataContract>
<CommandType(CommandType.Attribute)>
<SelectionType(SelectionType.Document)>
<SelectionType(SelectionType.Component)>
<SelectionType(SelectionType.CutListItem)>
Public Class SetCustomPropertyCommand
    Inherits SelectionCommand

    Public Sub New()
    End Sub

    ''' <summary>
    ''' If the selection name starts with a "@", it's a document custom property.
    ''' If it contains "@@", it's a component custom property.
    ''' Otherwise, it's a cutlist property.
    ''' </summary>
    Private Shared Function ExtractActualSelection(selection As String) As String

        ' The "@@" check runs before the single "@" check, because "@@" also contains "@".
        ' Checking in the other order would treat every component property as a document property.
        Dim separatorIndex As Integer = selection.IndexOf("@@")

        If separatorIndex >= 0 Then

            ' We got a property name, remove it from the selection name
            ExtractActualSelection = selection.Substring(separatorIndex + 2)

        Else

            ' A single "@" anywhere, not only at the start, keeps the whole text as the selection.
            separatorIndex = selection.IndexOf("@")

            If separatorIndex >= 0 Then

                ' no property name: "@name", use the name as is
                ExtractActualSelection = selection

            Else

                ' no selection type: cutlist property
                ExtractActualSelection = String.Empty
            End If
        End If
    End Function

    ''' <summary>
    ''' If the selection name starts with a "@", it's a document custom property.
    ''' If it contains "@@", it's a component custom property.
    ''' Otherwise, it's a cutlist property.
    ''' </summary>
    Private Shared Function ExtractPropertyName(selection As String) As String

        ' Mirrors ExtractActualSelection. Together they split "Weight@@Part1" into property
        ' "Weight" and selection "Part1". "@Doc" gives property "" and selection "@Doc". "Weight"
        ' gives property "Weight" and selection "".
        Dim separatorIndex As Integer = selection.IndexOf("@@")

        If separatorIndex >= 0 Then

            ' We got a property name
            ExtractPropertyName = selection.Substring(0, separatorIndex)

        Else

            separatorIndex = selection.IndexOf("@")

            If separatorIndex >= 0 Then

                ' no property name: "@name"
                ExtractPropertyName = String.Empty

            Else

                ' no selection type: assume cutlist property
                ExtractPropertyName = selection
            End If
        End If
    End Function

    ''' <summary>
    ''' Setting this also overwrites PropertyName. Assign SelectionName first and PropertyName
    ''' after, or the explicit property name is lost. A Nothing value throws, because IndexOf is
    ''' called on it.
    ''' </summary>
    Public Overrides Property SelectionName As String
        Get
            Return MyBase.SelectionName
        End Get
        Set(value As String)
            ' A deserialized command already holds the selection part; its property name
            ' follows as its own data member.
            If _deserializing Then
                MyBase.SelectionName = value
                Return
            End If
            ' The property name is taken from the raw value before the base stores only the
            ' selection part.
            _propertyName = ExtractPropertyName(value)
            MyBase.SelectionName = ExtractActualSelection(value)
        End Set
    End Property

    Private _deserializing As Boolean

    <System.Runtime.Serialization.OnDeserializing()>
    Private Sub OnDeserializing(context As System.Runtime.Serialization.StreamingContext)
        _deserializing = True
    End Sub

    <System.Runtime.Serialization.OnDeserialized()>
    Private Sub OnDeserialized(context As System.Runtime.Serialization.StreamingContext)
        _deserializing = False
    End Sub

    Private _propertyName As String
    <CommandArgument()> <System.Runtime.Serialization.DataMember()>
    Public Property PropertyName() As String
        Get
            Return _propertyName
        End Get
        Set(value As String)
            _propertyName = value
        End Set
    End Property


    Private _value As String

    <CommandArgument()> <Value(False)> <System.Runtime.Serialization.DataMember()>
    Public Property PropertyValue() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property

    Public Overloads Overrides ReadOnly Property Value As Object
        Get
            Return _value
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Set custom property {1} value to {2}", Index, SelectionName, PropertyValue)
    End Function

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            If String.IsNullOrEmpty(_propertyName) Then
                Return SelectionName
            End If

            If String.IsNullOrEmpty(SelectionName) Then
                Return _propertyName
            End If

            Return String.Format("{0}@@{1}", _propertyName, SelectionName)
        End Get
    End Property

End Class


''' <summary>
''' Uses the same name parsing as the set command. The read value is returned through Value and
''' written back.
''' </summary>
<System.Runtime.Serialization.DataContract>
<CommandType(CommandType.ReadAttribute)>
Public Class ReadCustomPropertyCommand
    Inherits SetCustomPropertyCommand

    Public Sub New()
    End Sub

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

    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Read custom property {1} value", Index, SelectionName)
    End Function

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            ' The property name is stored apart, so only the selection part goes through the
            ' component rule, as in the set command.
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

End Class
