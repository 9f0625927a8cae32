''' <summary>
''' Sets a component's density. The value is passed as given, with no range check, so zero or a
''' negative number is not rejected here.
''' </summary>
<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.Density)> _
<SelectionType(SelectionType.Component)>
Public Class SetDensityCommand
    Inherits SelectionCommand

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new density command to change the density of a component based on a selection.
    ''' </summary>
    ''' <param name="selectionName">The full path of the item to change density.
    ''' </param>
    ''' <param name="density">The new density value.</param>
    Public Sub New(ByVal selectionName As String, ByVal density As Double)
        MyBase.New(selectionName)
        _density = density
    End Sub

    Private _density As Double

    ''' <summary>
    ''' Property that represents the density value of the command.
    ''' </summary>
    <CommandArgument()> <Value(True)> <System.Runtime.Serialization.DataMember()>
    Public Property Density() As Double
        Get
            Return Me._density
        End Get
        Set(ByVal value As Double)
            Me._density = value
        End Set
    End Property

    ''' <summary>
    ''' Boxes the Double, so Value is never Nothing.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Value As Object
        Get
            Return _density
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Set density of {1} to {2}", Index, SelectionName, Me.Density)
    End Function

    ''' <summary>
    ''' ToString shows the raw SelectionName, while execution uses this resolved form.
    ''' </summary>
    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

End Class
