' SuppressCommand is an abstract base that stores one Boolean suppression value, serialized and
' returned boxed as Value. SuppressFeatureCommand and SuppressComponentCommand differ mainly in
' how they resolve the selection: the feature rule versus the component rule. They also differ in
' the wording ToString uses when the value is False. The component command is registered under two
' command types, with SuppressComp marked as not the default. GetSuppressionCommand is the
' matching query. Its caller waits for completion, and IsSuppressed is written back to the source
' as Value. IsSuppressed is not serialized. That command passes its selection name through
' unchanged.
Imports System.ComponentModel

<System.Runtime.Serialization.DataContract()>
Public MustInherit Class SuppressCommand
    Inherits SelectionCommand

    Protected Sub New()
    End Sub

    Protected Sub New(ByVal selectionName As String, ByVal suppressionValue As Boolean)
        MyBase.New(selectionName)
        ' True means suppress and False means unsuppress or resolve. The default constructor
        ' leaves the value False.
        _value = suppressionValue
    End Sub

    Private _value As Boolean

    <System.Runtime.Serialization.DataMember(), CommandArgument(), [Value](True),
        Category("Behavior"),
        DisplayName("Suppress"),
        Description("New suppression value for the selection. True to suppress, False to unsuppress.")>
    Public Property SuppressionValue() As Boolean
        Get
            Return Me._value
        End Get
        Set(ByVal value As Boolean)
            Me._value = value
        End Set
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            ' Boxed Boolean, so callers get an Object holding True or False rather than a string.
            Return _value
        End Get
    End Property

End Class

<System.Runtime.Serialization.DataContract>
<CommandType(CommandType.SuppressFeature)>
<Description("Suppress or unsuppress a feature.")>
<SelectionType(SelectionType.Feature)>
Public Class SuppressFeatureCommand
    Inherits SuppressCommand

    Public Sub New()
    End Sub

    Public Sub New(ByVal selectionName As String, ByVal suppressionValue As Boolean)
        MyBase.New(selectionName, suppressionValue)
    End Sub

    Public Overrides Function ToString() As String

        ' The text depends on the flag. With Index 3 and selection "Boss1", True gives "Command 3:
        ' Suppress feature Boss1" and False gives "Command 3: Unsuppress feature Boss1".
        If Me.SuppressionValue Then
            Return String.Format("Command {0}: Suppress feature {1}", Index, SelectionName)
        End If

        Return String.Format("Command {0}: Unsuppress feature {1}", Index, SelectionName)
    End Function

    Public Overrides ReadOnly Property EffectiveSelectionName() As String
        Get
            ' Uses the feature rule, unlike the component and delete commands, which use
            ' ComponentSelectionName.
            Return FeatureSelectionName(SelectionName)
        End Get
    End Property

End Class

''' <summary>
''' Two command types map to this class. isdefault:=False on SuppressComp leaves Suppress as the
''' default type.
''' </summary>
<System.Runtime.Serialization.DataContract> _
<CommandType(CommandType.Suppress)> _
<CommandType(CommandType.SuppressComp, isdefault:=False)> _
<Description("Suppress or unsuppress a component.")> _
<SelectionType(SelectionType.Component)> _
Public Class SuppressComponentCommand
    Inherits SuppressCommand

    Public Sub New()
    End Sub

    Public Sub New(ByVal selectionName As String, ByVal suppressionValue As Boolean)
        MyBase.New(selectionName, suppressionValue)
    End Sub

    Public Overrides Function ToString() As String

        If Me.SuppressionValue Then

            Return String.Format("Command {0}: Suppress component {1}", Index, SelectionName)
        End If

        ' For components, False is reported as "Resolve" rather than "Unsuppress".
        Return String.Format("Command {0}: Resolve component {1}", Index, SelectionName)
    End Function

    Public Overrides ReadOnly Property EffectiveSelectionName() As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

End Class

<System.Runtime.Serialization.DataContract> _
<CommandType(CommandType.GetSuppression)> _
<Description("Get the suppression state of a feature or component.")> _
<SelectionType(SelectionType.Feature)> _
<SelectionType(SelectionType.Component)> _
Public Class GetSuppressionCommand
    Inherits SelectionCommand

    Public Sub New()
    End Sub

    Public Sub New(ByVal selectionName As String)
        MyBase.New(selectionName)
    End Sub

    Private _isSuppressed As Boolean

    ''' <summary>
    ''' IsSuppressed has no DataMember, so it is not serialized. It is filled in after execution and
    ''' read back through Value.
    ''' </summary>
    Public Property IsSuppressed() As Boolean
        Get
            Return _isSuppressed
        End Get
        Set(ByVal value As Boolean)
            _isSuppressed = value
        End Set
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _isSuppressed
        End Get
    End Property

    Public Overrides ReadOnly Property WaitUntilCompleted() As Boolean
        Get
            ' This command and WriteValueToSource make the caller wait, then copy IsSuppressed
            ' back to the source.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property WriteValueToSource() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property EffectiveSelectionName() As String
        Get
            ' The selection name is returned unchanged, with neither the feature rule nor the
            ' component rule applied, because the command accepts both features and components.
            Return SelectionName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Get suppression state of {1}", Index, SelectionName)
    End Function

End Class
