' Lazily caches one parameter object per pair of parameter info and configuration. The indexer
' builds a ParameterConfigurationVector key and returns the cached entry if there is one.
' Otherwise it asks the parameter's feature to create the parameter, stores it and hands it to
' Watch. The Remove overloads drop every entry tied to one configuration or one parameter info.
' ParameterConfigurationVector supplies the Equals and GetHashCode that let separately built keys
' for the same pair find the same entry.
Imports System.ComponentModel

Partial Public Class ParameterDictionary
    Implements Interfaces.Cad.IParameterDictionary

    Private _values As Dictionary(Of ParameterConfigurationVector, Interfaces.Cad.IParameter) _
        = New Dictionary(Of ParameterConfigurationVector, Interfaces.Cad.IParameter)

    Private _document As Interfaces.Cad.IDocument

    Default Public ReadOnly Property Item(ByVal parameterInfo As Interfaces.Cad.IParameterInfo, ByVal configuration As Interfaces.Cad.IConfiguration) As Interfaces.Cad.IParameter Implements Interfaces.Cad.IParameterDictionary.Item
        Get
            Dim document As Interfaces.Cad.IDocument = parameterInfo.Feature.Document
            Dim key As ParameterConfigurationVector = New ParameterConfigurationVector(parameterInfo, configuration)
            If _values.ContainsKey(key) = True Then
                Return _values(key)
            Else
                ' The new parameter is added before Watch runs, so any later lookup with an equal
                ' key returns this same instance instead of creating another.
                Dim result As Interfaces.Cad.IParameter = parameterInfo.Feature.CreateParameter(parameterInfo, configuration)
                _values.Add(key, result)
                Watch(result)
                Return result
            End If

        End Get
    End Property

    Friend Sub Remove(ByVal configuration As Interfaces.Cad.IConfiguration)
        ' Matching keys are copied into an array first, because removing from the Dictionary while
        ' enumerating its Keys would throw; matching uses reference identity (Is), not Equals.
        Dim removedKeys As ParameterConfigurationVector() = (From pv As ParameterConfigurationVector In _values.Keys Where pv.Configuration Is configuration Select pv).ToArray
        For Each key As ParameterConfigurationVector In removedKeys
            _values.Remove(key)
        Next
    End Sub

    Friend Sub Remove(ByVal parameter As Interfaces.Cad.IParameterInfo)
        ' Same two-pass removal as above, here selecting keys whose parameter info is the very
        ' same object.
        Dim removedKeys As ParameterConfigurationVector() = (From pv As ParameterConfigurationVector In _values.Keys Where pv.Parameter Is parameter Select pv).ToArray
        For Each key As ParameterConfigurationVector In removedKeys
            _values.Remove(key)
        Next
    End Sub

    Public ReadOnly Property Keys As IEnumerable(Of ParameterConfigurationVector)
        Get
            ' Returns a copied list, so callers can keep enumerating it while entries are added or
            ' removed.
            Return _values.Keys.ToList
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements Interfaces.Cad.IParameterDictionary.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Private _isDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements Interfaces.Cad.IParameterDictionary.IsDisposed, Interfaces.Cad.IDisposableObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Only marks the dictionary disposed; cached parameters stay in place.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If _isDisposed = False Then
        End If
        _isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Call the sub that will do the clean up
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Friend Sub New(ByVal document As Interfaces.Cad.IDocument)
        _document = document
    End Sub

    ''' <summary>
    ''' With this constructor Document stays Nothing.
    ''' </summary>
    Friend Sub New()

    End Sub

    ReadOnly Property Document As Interfaces.Cad.IDocument Implements Interfaces.Cad.IParameterDictionary.Document
        Get
            Return _document
        End Get
    End Property
End Class

''' <summary>
''' Composite dictionary key pairing a parameter info with a configuration. The parameter is
''' required and the configuration may be Nothing.
''' </summary>
Public Class ParameterConfigurationVector

    Private _parameter As Interfaces.Cad.IParameterInfo

    Private _configuration As Interfaces.Cad.IConfiguration
    Friend Sub New(ByVal parameter As Interfaces.Cad.IParameterInfo, ByVal configuration As Interfaces.Cad.IConfiguration)
        If parameter Is Nothing Then
            Throw New System.ArgumentNullException
        End If
        _parameter = parameter
        _configuration = configuration
    End Sub

    Public ReadOnly Property Parameter As Interfaces.Cad.IParameterInfo
        Get
            Return _parameter
        End Get
    End Property

    Public ReadOnly Property Configuration As Interfaces.Cad.IConfiguration
        Get
            Return _configuration
        End Get
    End Property

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If
        ' Requires the exact runtime type, so an instance of a derived class never compares equal
        ' to this one.
        If obj.GetType.Equals(GetType(ParameterConfigurationVector)) = False Then
            Return False
        End If
        Dim other As ParameterConfigurationVector = obj
        Try
            ' A key without a configuration equals only another key without one and with an equal
            ' parameter.
            If Me.Configuration Is Nothing Then
                If other.Configuration Is Nothing And other.Parameter.Equals(Me.Parameter) Then
                    Return True
                Else
                    Return False
                End If
            Else
                ' VB's And does not short-circuit, so both Equals calls always run.
                If Me.Configuration.Equals(other.Configuration) And Me.Parameter.Equals(other.Parameter) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Overloads Overrides Function GetHashCode() As Integer
        ' Combines the hashes with bitwise Or, e.g. 5 Or 3 = 7; a key with no configuration hashes
        ' the same as its parameter alone.
        Dim result As Integer = Me.Parameter.GetHashCode
        If Me.Configuration IsNot Nothing Then
            result = result Or Me.Configuration.GetHashCode
        End If
        Return result
    End Function

    Public Overloads Overrides Function ToString() As String
        ' Names are joined with no separator, e.g. parameter "D1" and configuration "Default" give
        ' "D1Default".
        Dim result As String = Me.Parameter.Name
        If Me.Configuration IsNot Nothing Then
            result &= Me.Configuration.Name
        End If
        Return result
    End Function
End Class
