''' <summary>
''' Marks a class as a custom activity to be exposed in the workflow engine UI.
''' </summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class CustomActivityAttribute
    Inherits Attribute

    ''' <summary>
    ''' Name is Nothing when the attribute is applied without arguments.
    ''' </summary>
    Public Sub New(Optional name As String = Nothing)
        _name = name
    End Sub

    ''' <summary>
    ''' Activity name as shown in UI.
    ''' </summary>
    Public Property Name As String
        Get
            Return _name
        End Get

        Set(value As String)
            _name = value
        End Set
    End Property

    Private _name As String
End Class
