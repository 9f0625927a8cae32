' Pairs a DispatcherOperation with an optional description for display, and takes equality and
' hashing from the operation alone.
Imports System.Windows.Threading

Public Class DispatcherOperationWrapper
    Private _description As String
    Private _operation As DispatcherOperation

    Friend Sub New(operation As DispatcherOperation)
        Me.New(operation, Nothing)
    End Sub

    Public Overrides Function GetHashCode() As Integer
        ' The hash comes from the operation, so it agrees with Equals.
        Return _operation.GetHashCode()
    End Function

    ''' <summary>
    ''' Descriptions are ignored, so MessagePump can remove a listed wrapper by passing a new one
    ''' built without a description; any object that is not a wrapper is unequal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim dow As DispatcherOperationWrapper = TryCast(obj, DispatcherOperationWrapper)

        If dow Is Nothing Then
            Return False
        End If

        Return _operation.Equals(dow.Operation)
    End Function
    Friend Sub New(operation As DispatcherOperation, description As String)
        _operation = operation
        _description = description
    End Sub
    ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property
    ReadOnly Property Operation() As DispatcherOperation
        Get
            Return _operation
        End Get
    End Property


End Class
