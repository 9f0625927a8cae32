Imports SolbeLia.Interfaces
Imports ParameterValue = SolbeLia.Interfaces.Cad.ParameterValue
Imports ParameterValueChangedEventArgs = SolbeLia.Interfaces.Cad.ParameterValueChangedEventArgs

Friend Class FakeProxy
    Implements ISelectedItemProxy

    Public ReadOnly Property Configurations As New ConfigurationInfoCollection Implements ISelectedItemProxy.Configurations
    Public Property Selections As SelectionCollection Implements ISelectedItemProxy.Selections
    Public Property Behavior As ConfigurationBehavior Implements ISelectedItemProxy.Behavior
End Class

''' <summary>A selected document of the model behaviour that keeps the parameter values written to it.</summary>
Friend Class FakeSelection
    Implements ISelection

    Private ReadOnly _values As New Dictionary(Of String, ParameterValue)

    Public Sub New(fileName As String)
        Info = New SelectionInfoBase(SelectionType.Document, fileName, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Event ParameterValueChanged As EventHandler(Of ParameterValueChangedEventArgs) Implements ISelection.ParameterValueChanged
    Public ReadOnly Property Info As ISelectionInfo Implements ISelection.Info
    Public Property Behavior As ConfigurationBehavior = ConfigurationBehavior.Model Implements ISelection.Behavior
    Public ReadOnly Property Features As IFeatureInfo() Implements ISelection.Features
    Public ReadOnly Property Configurations As IConfigurationInfo() Implements ISelection.Configurations
    Public ReadOnly Property ReferencedConfiguration As IConfigurationInfo Implements ISelection.ReferencedConfiguration
    Public ReadOnly Property ReferencedConfigurationName As String Implements ISelection.ReferencedConfigurationName

    Public Property ParameterValue(parameterPath As String) As ParameterValue Implements ISelection.ParameterValue
        Get
            Return _values(parameterPath)
        End Get
        Set(value As ParameterValue)
            _values(parameterPath) = value
        End Set
    End Property

    Public Property ParameterValue(parameterPath As String, configurationName As String) As ParameterValue Implements ISelection.ParameterValue
        Get
            Return _values(configurationName & "@" & parameterPath)
        End Get
        Set(value As ParameterValue)
            _values(configurationName & "@" & parameterPath) = value
        End Set
    End Property

    Public Function ConfigurationExists(configurationName As String) As Boolean Implements ISelection.ConfigurationExists
        Return False
    End Function

    Public Function ParameterExists(parameterPath As String) As Boolean Implements ISelection.ParameterExists
        Return _values.ContainsKey(parameterPath)
    End Function

    Default Public ReadOnly Property Parameter(parameterPath As String) As IParameter Implements ISelection.Parameter
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Default Public ReadOnly Property Parameter(parameterPath As String, configurationName As String) As IParameter Implements ISelection.Parameter
        Get
            Throw New NotSupportedException()
        End Get
    End Property
End Class
