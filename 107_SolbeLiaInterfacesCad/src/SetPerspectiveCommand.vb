' Carries a Boolean perspective setting for a component or assembly selection. The Boolean is
' returned boxed as Value. Only the parameterless constructor is public, so outside code sets
' PerspectiveValue through the property. The selection goes through the component rule, and the
' ToString text is fixed whatever the value.
Imports System.ComponentModel

<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.SetPerspective)> _
<SelectionType(SelectionType.Component)> _
<SelectionType(SelectionType.Assembly)> _
Public Class SetPerspectiveCommand
    Inherits SelectionCommand

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Protected, so only derived classes can build the command with a selection and value in one
    ''' call.
    ''' </summary>
    Protected Sub New(ByVal selectionName As String, ByVal perspectiveValue As Boolean)
        MyBase.New(selectionName)
        _value = perspectiveValue
    End Sub

    Private _value As Boolean

    <CommandArgument(), System.Runtime.Serialization.DataMember(), [Value](True),
        Category("Behavior"),
        DisplayName("Set perspective"),
        Description("New perspective value for the selection. True to add, False to remove.")>
    Public Property PerspectiveValue() As Boolean
        Get
            Return Me._value
        End Get
        Set(ByVal value As Boolean)
            Me._value = value
        End Set
    End Property

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _value
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' The text is the same whether PerspectiveValue is True or False.
        Return String.Format("Command {0}: Add perspective to the model view", Index)
    End Function

End Class
