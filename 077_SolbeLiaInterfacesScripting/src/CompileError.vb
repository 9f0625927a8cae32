''' <summary>
''' Carries one compiler diagnostic: its message text and the line and column where it was reported.
''' The class is serializable so it can travel inside a serialized ScriptCompilationException
''' together with its collection.
''' </summary>
<Serializable()>
Public Class CompileError

    Private _column As Integer

    Private _description As String

    Private _lineNumber As Integer

    Public Sub New()
    End Sub

    Public Property Column() As Integer
        Get
            Return _column
        End Get
        Set
            _column = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set
            _description = value
        End Set
    End Property

    Public Property LineNumber() As Integer
        Get
            Return _lineNumber
        End Get
        Set
            _lineNumber = value
        End Set
    End Property

End Class
