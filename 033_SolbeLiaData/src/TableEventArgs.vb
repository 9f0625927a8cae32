''' <summary>
''' Event data for a DataTable that needs to be updated
''' </summary>
''' <remarks></remarks>
Public Class TableEventArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' Defaults to True, so args built with the one-argument constructor report FillData as True.
    ''' </summary>
    Private _fillData As Boolean = True
    Private _table As DataTable

    Public Sub New(ByVal table As DataTable)
        _table = table
    End Sub

    Public Sub New(ByVal table As DataTable, ByVal fillData As Boolean)
        _table = table
        _fillData = fillData
    End Sub

    Public ReadOnly Property FillData As Boolean
        Get
            Return _fillData
        End Get
    End Property

    ''' <summary>
    ''' Unlike FillData, Table can be reassigned after construction; DataSet passes this same args
    ''' object on to its own TableNeedsUpdate subscribers.
    ''' </summary>
    Public Property Table As DataTable
        Get
            Return _table
        End Get
        Set(ByVal value As DataTable)
            _table = value
        End Set
    End Property

End Class
