' Binds a nullable Boolean to a toggle variable proxy. UpdateValue pulls the proxy's value into
' the backing field and raises change notifications. The Value setter stores a user change and
' calls RequestWriteValue, and WriteValue later pushes the field to the proxy inside the
' PostprocessVariable scope. After a refresh, a Nothing value marks the toggle as three-state and
' shows as empty text in ReadonlyValue.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
Public Class TogglePresenter
    Inherits HeaderInputPresenter(Of ToggleVariableTypeSection)

    Public Sub New(parent As UserInterfaceElementPresenter, section As VariableInputSection, keepUnchangedByUser As Boolean)
        MyBase.New(parent, section, keepUnchangedByUser)
    End Sub

    Public Sub New(documentManagerModePresenter As DocumentManagerModePresenter, variable As VariableProxy, keepUnchangedByUser As Boolean)
        MyBase.New(documentManagerModePresenter, variable, keepUnchangedByUser)
    End Sub

    Public ReadOnly Property ToggleProxy As VariableProxy.ToggleVariableTypeProxy
        Get
            ' Nothing when there is no variable proxy; DirectCast raises InvalidCastException if
            ' the variable type is some other proxy kind.
            Return DirectCast(VariableProxy?.VariableType, VariableProxy.ToggleVariableTypeProxy)
        End Get
    End Property

    Private _value As Boolean?
    Public Property Value As Boolean?
        Get
            Return _value
        End Get
        Set(newValue As Boolean?)
            ' Nullable Equals treats two Nothing values as equal, so assigning Nothing over
            ' Nothing raises no events and requests no write.
            If Not _value.Equals(newValue) Then
                _value = newValue
                OnPropertyChanged(New PropertyChangedEventArgs("Value"))
                OnPropertyChanged(New PropertyChangedEventArgs("IsThreeState"))
                RequestWriteValue()
            End If
        End Set
    End Property

    Private _isThreeState As Boolean = False
    Public ReadOnly Property IsThreeState As Boolean
        Get
            Return _isThreeState
        End Get
    End Property

    Protected Overrides Sub UpdateValue(token As Threading.CancellationToken)
        Dim toggleProxy = Me.ToggleProxy
        If toggleProxy Is Nothing Then
            Exit Sub
        End If

        ' The fields are assigned directly, not through Value, so refreshing from the proxy does
        ' not call RequestWriteValue and echo the value back.
        _value = toggleProxy.TypedValue
        _isThreeState = Not _value.HasValue

        OnPropertyChanged(New PropertyChangedEventArgs("IsThreeState"))
        OnPropertyChanged(New PropertyChangedEventArgs("Value"))

        MyBase.UpdateValue(token)
    End Sub

    Protected Overrides Sub WriteValue(token As Threading.CancellationToken)
        Using PostprocessVariable()
            Me.ToggleProxy.TypedValue = _value
        End Using
        MyBase.WriteValue(token)
    End Sub

    Public Overrides ReadOnly Property ReadonlyValue As String
        Get
            If Not _value.HasValue Then
                Return String.Empty
            End If

            Dim toggleDefinition = DirectCast(Me.VariableProxy.Definition.Type, ToggleVariableTypeSection)
            ' _value is known to have a value here; True maps to the definition's TrueValue text
            ' and False to FalseValue.
            If _value Then
                Return toggleDefinition.TrueValue
            Else
                Return toggleDefinition.FalseValue
            End If
        End Get
    End Property

End Class
End Namespace
