''' <summary>
''' Event data for a DataSet that needs to be updated
''' </summary>
''' <remarks></remarks>
Public Class DataSetEventArgs

    ''' <summary>
    ''' True unless the two-argument constructor supplies a value.
    ''' </summary>
    Private _fillData As Boolean = True
    Private _dataSet As DataSet

    ''' <summary>
    ''' FillData stays True with this constructor.
    ''' </summary>
    Public Sub New(ByVal dataSet As DataSet)
        _dataSet = dataSet
    End Sub

    Public Sub New(ByVal dataSet As DataSet, ByVal fillData As Boolean)
        _dataSet = dataSet
        _fillData = fillData
    End Sub

    Public ReadOnly Property FillData As Boolean
        Get
            Return _fillData
        End Get
    End Property

    Public ReadOnly Property DataSet As DataSet
        Get
            Return _dataSet
        End Get
    End Property

End Class
