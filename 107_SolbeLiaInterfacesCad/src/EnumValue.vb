Namespace Global.SolbeLia.Interfaces.Application

    ''' <summary>
    ''' One member of an enum, listed by name.
    ''' </summary>
    Public Class EnumValue
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public NotInheritable Class EnumHelper

        Private Sub New()
        End Sub

        Public Shared Function GetEnumsOrderedByName(Of T)(ByVal removePrefix As String) As IEnumerable(Of EnumValue)
            Return GetEnumsOrderedByName(GetType(T), removePrefix)
        End Function

        ''' <summary>
        ''' The members of enumType ordered by name, with removePrefix taken off the names. The
        ''' result is a list, so RemoveEnumPrefix can change the names on it afterwards.
        ''' </summary>
        Public Shared Function GetEnumsOrderedByName(ByVal enumType As Type, ByVal removePrefix As String) As IEnumerable(Of EnumValue)
            Dim values As List(Of EnumValue) = (From name In [Enum].GetNames(enumType)
                                                Order By name
                                                Select New EnumValue With {.Name = name, .Value = [Enum].Parse(enumType, name)}).ToList()
            RemoveEnumPrefix(values, removePrefix)
            Return values
        End Function

        Public Shared Sub RemoveEnumPrefix(ByVal enums As IEnumerable(Of EnumValue), ByVal prefix As String)
            If String.IsNullOrEmpty(prefix) Then Return
            For Each value As EnumValue In enums
                If value.Name.StartsWith(prefix, StringComparison.Ordinal) Then
                    value.Name = value.Name.Substring(prefix.Length)
                End If
            Next
        End Sub

    End Class

End Namespace
