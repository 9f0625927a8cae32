' Orders two items of type T by the value one PropertyDescriptor reads from each, in the direction
' fixed at construction. Compare reads both values through GetPropertyValue, then hands them to
' CompareAscending or CompareDescending, and the descending result is the ascending one negated.
' The three helpers are overridable, so a subclass can change how values are read or ranked
' without touching Compare.
Imports System.ComponentModel
Namespace Collections.Generic
Public Class PropertyComparer(Of T)
    Implements IComparer(Of T)

    Private _propertyDescriptor As System.ComponentModel.PropertyDescriptor
    Private _listSortDirection As System.ComponentModel.ListSortDirection

    Public Sub New(ByVal PropertyDescriptor As PropertyDescriptor, _
                   ByVal ListSortDirection As System.ComponentModel.ListSortDirection)
        _propertyDescriptor = PropertyDescriptor
        _listSortDirection = ListSortDirection
    End Sub

#Region "Properties"
    Public ReadOnly Property PropertyDescriptor As System.ComponentModel.PropertyDescriptor
        Get
            Return _propertyDescriptor
        End Get
    End Property

    Public ReadOnly Property ListSortDirection As System.ComponentModel.ListSortDirection
        Get
            Return _listSortDirection
        End Get
    End Property

#End Region

    Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements IComparer(Of T).Compare
        Dim xValue As Object = GetPropertyValue(x, _propertyDescriptor)
        Dim yValue As Object = GetPropertyValue(y, _propertyDescriptor)
        If ListSortDirection = System.ComponentModel.ListSortDirection.Ascending Then
            Return CompareAscending(xValue, yValue)
        Else
            Return CompareDescending(xValue, yValue)
        End If
    End Function

    Protected Overridable Function GetPropertyValue(ByVal [Object] As Object, _
                                        ByVal PropertyDescriptor As PropertyDescriptor) As Object
        Return PropertyDescriptor.GetValue([Object])
    End Function
    Protected Overridable Function CompareAscending(ByVal xValue As Object, _
                                          ByVal yValue As Object) As Integer
        Dim CompareResult As Integer = 0
        ' Nothing sorts before any non-null value, and two Nothing values count as equal.
        If xValue Is Nothing Then
            CompareResult = If(yValue Is Nothing, 0, -1)
        ElseIf GetType(IComparable).IsAssignableFrom(xValue.GetType) Then
            CompareResult = CType(xValue, IComparable).CompareTo(yValue)
        ElseIf xValue.Equals(yValue) Then
            CompareResult = 0
        Else

            If xValue Is Nothing And Not yValue Is Nothing Then
                Return -1
            End If
            ' A non-null value that is not comparable sorts after Nothing.
            If yValue Is Nothing And Not xValue Is Nothing Then
                Return 1
            End If
            ' Last resort: the string forms are compared, so for example 10 and 9 wrapped in such
            ' a type order as "10" before "9".
            CompareResult = xValue.ToString.CompareTo(yValue.ToString)
        End If

        Return CompareResult

    End Function
    Protected Overridable Function CompareDescending(ByVal xValue As Object, _
                                           ByVal yValue As Object) As Integer
        ' Negation flips the sign, so an ascending -1 becomes 1 and equal values stay 0.
        Return CompareAscending(xValue, yValue) * -1
    End Function
End Class
End Namespace
