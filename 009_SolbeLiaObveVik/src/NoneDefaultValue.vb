' Placeholder meaning no default value has been chosen. It writes no XML element, reports no
' default and yields an empty string, so callers can treat it uniformly with the real
' default-value types.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    Public Class NoneDefaultValue
        Inherits DefaultValueType

        Public Sub New(ByVal section As DefaultValueBaseSection)
            MyBase.New(section)
        End Sub

        Public Sub New(e As XElement, s As DefaultValueBaseSection)
            MyBase.New(e, s)
        End Sub

        Public Overrides Function CreateElement() As XElement
            ' Returning Nothing means this choice leaves nothing in the serialized output.
            Return Nothing
        End Function

        Public Overrides ReadOnly Property HasDefaultValue As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides Function GetDefaultValue(p As IDefaultValueProvider) As String
            ' An empty string, not Nothing, so callers can use the result without a null check.
            Return String.Empty
        End Function

        Protected Overrides Function GetDisplayName() As String
            Return "Default value not selected."
        End Function
    End Class
End Namespace
