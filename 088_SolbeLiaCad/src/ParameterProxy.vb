' Wraps one parameter path of a component so clients can read, write and observe its value through
' INotifyPropertyChanged. The constructor subscribes to the referenced document's
' ParameterValueChanged event; the handler raises PropertyChanged for Value when a changed path
' contains this proxy's path, except while the proxy is writing itself. Reads and writes go
' through the component's ISelection ParameterValue, using the per-configuration form when the
' document behavior is Independent. Dispose removes the subscription, which otherwise keeps the
' proxy reachable from the document.
Imports System.ComponentModel
Imports SolbeLia.Interfaces

Public Class ParameterProxy
    Implements IDisposable
    Implements SolbeLia.Interfaces.IParameter
    Implements ComponentModel.INotifyPropertyChanged

#Region "Private Members"
    Private _component As Component
    Private WithEvents _document As Document

    Private _parameter As Parameter
    Private _parameterPath As String

    ''' <summary>
    ''' True only during the Value setter, so the change event caused by the proxy's own write is
    ''' not echoed back as PropertyChanged.
    ''' </summary>
    Private _changingValueByMyself As Boolean = False
#End Region

#Region "Constructors"
    Friend Sub New(ByVal component As Component, ByVal parameterPath As String)
        _component = component
        _document = component.ReferencedDocument
        AddHandler _document.ParameterValues.ParameterValueChanged, AddressOf ParameterValueChangedHandler
        _parameterPath = parameterPath
    End Sub
#End Region

#Region "Private Methods"

    Private Sub ParameterValueChangedHandler(ByVal sender As Object, ByVal e As ParameterValueChangedEventArgs)
        If _changingValueByMyself Then Return
        ' Contains is a substring test: a proxy for "Length" also reacts to a changed path such as
        ' "Beam/Length".
        If e.Parameter.Info.Path.Contains(_parameterPath) Then
            OnPropertyChanged(New PropertyChangedEventArgs("Value"))
        End If
    End Sub
#End Region

#Region "Public Methods"


    Public Property Value() As ParameterValue Implements SolbeLia.Interfaces.IParameter.Value
        Get
            ' Any behavior outside the three handled cases returns ParameterValue.Empty.
            Dim val As ParameterValue = ParameterValue.Empty
            Dim bhv As ConfigurationBehavior = Nothing

            bhv = _document.Behavior

            ' Independent reads the value stored for the component's referenced configuration;
            ' Linked and None read it without a configuration name.
            Select Case bhv
                Case SolbeLia.Interfaces.ConfigurationBehavior.Independent
                    val = CType(_component, SolbeLia.Interfaces.ISelection).ParameterValue(_parameterPath, _component.ReferencedConfiguration.Name)
                Case SolbeLia.Interfaces.ConfigurationBehavior.Linked, SolbeLia.Interfaces.ConfigurationBehavior.None
                    val = CType(_component, SolbeLia.Interfaces.ISelection).ParameterValue(_parameterPath)
            End Select

            Return val

        End Get
        Set(ByVal value As ParameterValue)
            ' The flag is cleared in Finally so a failed write does not leave the proxy
            ' permanently deaf to change events.
            _changingValueByMyself = True
            Try
                Select Case _document.Behavior
                    Case SolbeLia.Interfaces.ConfigurationBehavior.Independent
                        CType(_component, SolbeLia.Interfaces.ISelection).ParameterValue(_parameterPath, _component.ReferencedConfiguration.Name) = value
                    Case SolbeLia.Interfaces.ConfigurationBehavior.Linked, SolbeLia.Interfaces.ConfigurationBehavior.None
                        CType(_component, SolbeLia.Interfaces.ISelection).ParameterValue(_parameterPath) = value
                End Select


            Catch ex As Exception
                Throw
            Finally
                _changingValueByMyself = False
            End Try
        End Set
    End Property

    Public ReadOnly Property State() As ParameterValueState
        Get

        End Get
    End Property

    Public ReadOnly Property Configuration() As SolbeLia.Interfaces.IConfigurationInfo Implements SolbeLia.Interfaces.IParameter.Configuration
        Get
            Return _component.ReferencedConfiguration
        End Get
    End Property

    Public ReadOnly Property Info() As SolbeLia.Interfaces.IParameterInfo Implements SolbeLia.Interfaces.IParameter.Info
        Get
            Return _parameter.Info
        End Get
    End Property

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Removes the handler added in the constructor, only on explicit disposal.
                RemoveHandler _document.ParameterValues.ParameterValueChanged, AddressOf ParameterValueChangedHandler
            End If
        End If
        Me.disposedValue = True
    End Sub
#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
End Class
