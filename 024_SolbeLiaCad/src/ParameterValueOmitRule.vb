' Omits a component when a parameter of its referenced document holds one of the listed values.
' Add builds a map from parameter path to accepted values, keeping duplicates. Omit scans every
' path and value and returns true at the first match, using the invariant-culture comparison that
' CaseInsensitive selects.
Imports System.Collections.Generic

Public Class ParameterValueOmitRule
    Inherits ComponentOmitRule

    Private _values As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Comparison is case-sensitive by default. CaseInsensitive switches this field between the two
    ''' invariant-culture modes.
    ''' </summary>
    Private _stringComparison As StringComparison = StringComparison.InvariantCulture

    Public Property CaseInsensitive() As Boolean
        Get
            If _stringComparison = StringComparison.InvariantCulture Then
                Return False
            Else
                Return True
            End If
        End Get

        Set(ByVal value As Boolean)
            If value Then
                _stringComparison = StringComparison.InvariantCultureIgnoreCase
            Else
                _stringComparison = StringComparison.InvariantCulture
            End If
        End Set
    End Property

    Public Sub Add(ByVal paramPath As String, ByVal paramValue As String)
        If Not _values.ContainsKey(paramPath) Then
            Dim l As New List(Of String)
            l.Add(paramValue)
            _values.Add(paramPath, l)
        Else
            _values.Item(paramPath).Add(paramValue)
        End If
    End Sub

    Public Overrides Function Omit(ByVal component As Component) As Boolean
        For Each key In _values.Keys
            For Each compareValue As String In _values.Item(key)
                Dim param As Parameter = component.ReferencedDocument.Parameter(key)
                ' A value that is not a string becomes Nothing. String.Equals treats two Nothing
                ' values as equal, so such a value matches only a Nothing compare value. For
                ' example, after Add("Material", "Steel") with CaseInsensitive set, a value of
                ' "STEEL" causes the component to be omitted.
                Dim currentValue As String = TryCast(param.Value, String)

                If String.Equals(currentValue, compareValue, _stringComparison) Then
                    Return True
                End If
            Next
        Next

        Return False
    End Function
End Class
