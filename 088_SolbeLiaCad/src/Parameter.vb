' Represents one parameter of a feature for one configuration, or for none, and reads and writes
' its stored value through the overridable ReadValue and WriteValue. The value is read on the
' first access of Expression or Value and cached in _value; the setters write through and refresh
' the cache. The base ReadValue and WriteValue throw, so any read or write needs a derived class
' that overrides them.
Imports SolbeLia.Interfaces.Cad

Imports System.ComponentModel

Public Class Parameter
    Implements IParameter

    Private _configuration As IConfiguration

    Public ReadOnly Property Configuration As IConfiguration Implements IParameter.Configuration
        Get
            Return _configuration
        End Get
    End Property
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements IParameter.PropertyChanged

    Protected Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    ''' <summary>
    ''' The info is required. The configuration may be Nothing, which is what Feature passes for
    ''' configuration-independent parameters.
    ''' </summary>
    Protected Sub New(info As IParameterInfo, ByVal configuration As IConfiguration)
        If info Is Nothing Then Throw New ArgumentNullException("info")
        _info = info
        _configuration = configuration
    End Sub

    Protected Overridable Function ReadValue() As ParameterValue
        Throw New NotImplementedException("Parameter.ReadValue")
    End Function


    Protected Overridable Sub WriteValue(value As ParameterValue)
        Throw New NotImplementedException("Parameter.WriteValue")
    End Sub


    Dim _info As IParameterInfo

    Public ReadOnly Property Info As IParameterInfo Implements IParameter.Info
        Get
            Return _info
        End Get
    End Property

    Dim _exception As Exception

    Public ReadOnly Property Exception As Exception Implements IParameter.Exception
        Get
            Return _exception
        End Get
    End Property

    Public Property Expression As String Implements IParameter.Expression
        Get
            ' The first read loads and caches the stored value; later reads return the cached
            ' expression until a setter or SetDirty replaces it.
            If Not _hasBeenRead Then
                _value = ReadValue()
                _hasBeenRead = True
            End If
            Return _value.Expression

        End Get
        Set(value As String)
            ' Reads the stored value fresh instead of using the cache, so only the expression
            ' changes, then writes it back and caches it.
            Dim retVal = ReadValue()
            retVal.Expression = value
            WriteValue(retVal)
            _value = retVal
            _hasBeenRead = True


        End Set
    End Property

    ''' <summary>
    ''' Reloads the cache from the store at once instead of waiting for the next read.
    ''' </summary>
    Public Sub SetDirty()
        _value = ReadValue()
    End Sub


    ''' <summary>
    ''' Starts as ParameterValue.Empty and holds the stored value only once _hasBeenRead is True.
    ''' </summary>
    Dim _value As ParameterValue = ParameterValue.Empty
    ''' <summary>
    ''' Indicates whether the value has been read
    ''' </summary>
    Private _hasBeenRead As Boolean = False


    ''' <summary>
    ''' Evaluated parameter value
    ''' </summary>
    Public Property Value As Object Implements IParameter.Value
        Get
            If Not _hasBeenRead Then
                _value = ReadValue()
                _hasBeenRead = True
            End If
            Return _value.EvaluatedValue

        End Get
        Set(value As Object)
            Dim retVal As ParameterValue = ParameterValue.Empty

            ' For a DictionaryList parameter, a value of the form "key|text" with exactly two
            ' parts stores the second part as the evaluated value, so "3|Steel" gives "Steel". Any
            ' other value is stored whole. The expression set below still gets the full string,
            ' here "3|Steel".
            If Me.Info.ParameterType = Interfaces.Cad.ParameterType.DictionaryList Then
                If value IsNot Nothing Then
                    Dim correctValue = value
                    Dim values = value.ToString.Split("|"c)

                    If values.Count = 2 Then
                        correctValue = values(1)
                    End If
                    retVal.EvaluatedValue = correctValue

                End If

            Else
                retVal.EvaluatedValue = value

            End If
            ' A Nothing value leaves the evaluated value as it is in ParameterValue.Empty and
            ' stores an empty expression.
            If value Is Nothing Then
                retVal.Expression = String.Empty
            Else
                retVal.Expression = value.ToString
            End If
            WriteValue(retVal)
            _value = retVal
            _hasBeenRead = True

        End Set
    End Property


    Private _isDisposed As Boolean = False

    Public ReadOnly Property IsDisposed As Boolean Implements IParameter.IsDisposed
        ' Implementing IDisposable
        Get
            Return _isDisposed
        End Get
    End Property


    ''' <summary>
    ''' Only marks the instance as disposed; no resources are released here.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._isDisposed Then
        End If
        Me._isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
