''' <summary>
''' The face a parameter value shows to the document collection and its components: the
''' definition it belongs to, and its value as a ParameterValue through SolbeLia.Interfaces.IParameter.
''' </summary>
Partial Public Class Parameter
    Implements Interfaces.IParameter

    Public ReadOnly Property Definition As ParameterInfo
        Get
            Return TryCast(Me.Info, ParameterInfo)
        End Get
    End Property

    Private ReadOnly Property IParameter_Info As Interfaces.IParameterInfo Implements Interfaces.IParameter.Info
        Get
            Return TryCast(Me.Info, Interfaces.IParameterInfo)
        End Get
    End Property

    Private ReadOnly Property IParameter_Configuration As Interfaces.IConfigurationInfo Implements Interfaces.IParameter.Configuration
        Get
            Return TryCast(Me.Configuration, Interfaces.IConfigurationInfo)
        End Get
    End Property

    Private Property IParameter_Value As ParameterValue Implements Interfaces.IParameter.Value
        Get
            Return Me.CurrentValue
        End Get
        Set(ByVal value As ParameterValue)
            Me.CurrentValue = value
        End Set
    End Property
End Class
