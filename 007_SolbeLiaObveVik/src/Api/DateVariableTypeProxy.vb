' Presents a variable's stored text as a nullable Date. It parses and formats the text with the
' date type's Format under the invariant culture, so stored values round-trip whatever the machine
' culture is.
Imports SolbeLia.ObveVik.Profile

Namespace SolbeLia.ObveVik.Api
Public Class DateVariableTypeProxy
    Inherits VariableTypeProxy

    Public ReadOnly Property DateType As DateVariableType
        Get
            Return Variable.Definition.VariableType
        End Get
    End Property

    Public Property TypedValue As Nullable(Of Date)
        Get
            ' Empty text, or text that ParseExact rejects, yields Nothing; the parse exception is
            ' swallowed.
            Dim value As Nullable(Of Date) = Nothing
            Dim stringValue = Variable.Value
            If Not String.IsNullOrEmpty(stringValue) Then
                Try
                    value = Date.ParseExact(stringValue, DateType.Format, Globalization.CultureInfo.InvariantCulture)
                Catch ex As Exception

                End Try
            End If
            Return value
        End Get
        Set(value As Nullable(Of Date))
            ' Nothing is stored as an empty string, which the getter reads back as Nothing.
            If Not value.HasValue Then
                Variable.Value = String.Empty
            Else
                Dim typedValue = value.Value.ToString(DateType.Format, Globalization.CultureInfo.InvariantCulture)
                Variable.Value = typedValue
            End If
        End Set
    End Property

    Friend Sub New(ByVal variable As VariableProxy)
        MyBase.New(variable)
    End Sub

End Class
End Namespace
