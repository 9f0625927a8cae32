' Exception that carries an integer reason code along with its message; the parameterless
' constructor leaves Reason at 0.
Namespace SolbeLia.SolidWorks.CadSession
    Public Class AddinLoadFailedException : Inherits Exception
        Private _reason As Integer
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(message As String, reason As Integer)
            MyBase.New(message)
            _reason = reason
        End Sub

        Public ReadOnly Property Reason As Integer
            Get
                Return _reason
            End Get
        End Property
    End Class
End Namespace
