''' <summary>
''' Pairs a fixed original value with an editable Actual value and reports whether the two differ.
''' </summary>
Public Class Value

#Region "Members"
    Private _originalValue As Object = Nothing
    Private _actual As Object

#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByVal originalValue As Object)
        _originalValue = originalValue
    End Sub
#End Region

#Region "Properties"

    Public ReadOnly Property OriginalValue() As Object
        Get
            Return _originalValue
        End Get
    End Property

    Public Property Actual() As Object
        Get
            Return _actual
        End Get
        Set(ByVal value As Object)
            _actual = value
        End Set
    End Property

    Public ReadOnly Property Changed() As Boolean
        Get
            ' Object.Equals treats two Nothing values as equal, so an instance from the
            ' parameterless constructor starts unchanged, while one given a non-Nothing original
            ' reports Changed until Actual is set equal.
            Return Not Object.Equals(_actual, _originalValue)
        End Get
    End Property

#End Region

End Class
