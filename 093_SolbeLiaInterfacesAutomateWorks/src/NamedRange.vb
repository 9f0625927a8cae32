''' <summary>
''' Pairs a workbook name with its range. RefersTo is Nothing when GetRange returned Nothing, as
''' after disposal.
''' </summary>
Public Class NamedRange
    Private ReadOnly _refersTo As IRange
    Private ReadOnly _name As String

    Public Sub New(name As String, refersTo As IRange)
        _name = name
        _refersTo = refersTo
    End Sub

    Public ReadOnly Property RefersTo() As IRange
        Get
            Return _refersTo
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

End Class
