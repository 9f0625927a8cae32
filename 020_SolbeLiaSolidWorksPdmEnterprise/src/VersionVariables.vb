''' <summary>
''' The variable values of one file version: all of them, and grouped by configuration.
''' </summary>
<CLSCompliant(False)>
Public Class VersionVariables

    Public ReadOnly Property Variables As New List(Of VariableValue)

    Public ReadOnly Property ConfigurationVariables As New ConfigurationVariableDictionary

    Default Public ReadOnly Property Item(configuration As String) As IEnumerable(Of VariableValue)
        Get
            Return ConfigurationVariables(configuration)
        End Get
    End Property

    Public Sub Add(value As VariableValue)
        Variables.Add(value)
        If Not ConfigurationVariables.ContainsKey(value.Configuration) Then ConfigurationVariables.Add(value.Configuration, New List(Of VariableValue))
        ConfigurationVariables(value.Configuration).Add(value)
    End Sub

    Public Sub Clear()
        Variables.Clear()
        ConfigurationVariables.Clear()
    End Sub

    ''' <summary>
    ''' Values by configuration name, without case; a configuration with no values gives an empty list.
    ''' </summary>
    <CLSCompliant(False)>
    Public Class ConfigurationVariableDictionary
        Inherits Dictionary(Of String, List(Of VariableValue))

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Default Public Shadows ReadOnly Property Item(configuration As String) As List(Of VariableValue)
            Get
                Dim values As List(Of VariableValue) = Nothing
                If TryGetValue(configuration, values) Then Return values
                Return New List(Of VariableValue)
            End Get
        End Property
    End Class
End Class
