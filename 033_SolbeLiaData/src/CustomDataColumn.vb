''' <summary>
''' Custom data column.
''' </summary>
Public Class CustomDataColumn
    Inherits System.Data.DataColumn

    ''' <summary>
    ''' The Id stays "TempId" until Read sets it from the Id attribute. ToXml writes it back as
    ''' the column's Id.
    ''' </summary>
    Private _id As String = "TempId"
    ''' <summary>
    ''' Gets or sets the collection of ObjectId values for the elements that contain this item.
    ''' </summary>
    Public Property Id() As String
        Get
            Return _id
        End Get
        Set(value As String)
            _id = value
        End Set
    End Property

    ''' <summary>
    ''' The description is held only here; ToXml does not write it for columns.
    ''' </summary>
    Private _description As String
    ''' <summary>
    ''' Gets or sets the description of this item.
    ''' </summary>
    Public Shadows Property Description() As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

End Class
