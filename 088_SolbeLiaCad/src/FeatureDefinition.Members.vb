Imports System.ComponentModel

''' <summary>
''' A feature definition as a source of parameters in the sense of SolbeLia.Interfaces.Cad.
''' </summary>
Partial Public Class FeatureDefinition

    Private ReadOnly Property IParameterSource_ParameterInfo(ByVal parameterPath As String) As Interfaces.Cad.IParameterInfo Implements Interfaces.Cad.IParameterSource.ParameterInfo
        Get
            Return GetParameterDefinition(parameterPath)
        End Get
    End Property

    Private ReadOnly Property IParameterSource_Parameter(ByVal parameterPath As String) As Interfaces.Cad.IParameter Implements Interfaces.Cad.IParameterSource.Parameter
        Get
            Return Me(parameterPath)
        End Get
    End Property

    Private ReadOnly Property IParameterSource_Parameter(ByVal parameterPath As String, ByVal configurationName As String) As Interfaces.Cad.IParameter Implements Interfaces.Cad.IParameterSource.Parameter
        Get
            Return Me(parameterPath, Document.GetConfiguration(configurationName))
        End Get
    End Property

    Private Property IParameterSource_ConfigurationSpecificity As ConfigurationSpecificity Implements Interfaces.Cad.IParameterSource.ConfigurationSpecificity
        Get
            Return Document.ConfigurationSpecificity
        End Get
        Set(ByVal value As ConfigurationSpecificity)
            Document.ConfigurationSpecificity = value
        End Set
    End Property

    Private ReadOnly Property IParameterSource_IsDisposed As Boolean Implements Interfaces.Cad.IParameterSource.IsDisposed
        Get
            Return False
        End Get
    End Property

    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
