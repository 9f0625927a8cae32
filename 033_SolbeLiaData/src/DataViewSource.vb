Imports System.Windows

''' <summary>
''' Represents a <see cref="DependencyObject"/> class that acts as a dataview provider for other objects.
''' </summary>
Public Class DataViewSource
    Inherits FrameworkElement

    Public Shared ReadOnly DataSetsProperty As DependencyProperty =
    DependencyProperty.Register("DataSets",
    GetType(DataSetDictionary),
    GetType(SolbeLia.Data.DataViewSource),
    New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Gets or sets the collection of DataSet objects.
    ''' </summary>
    Public Property DataSets() As DataSetDictionary
        Get
            Return GetValue(DataSetsProperty)
        End Get
        Set(value As DataSetDictionary)
            SetValue(DataSetsProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' A new view is built only when DataSets changes. DataSetRef and DataTableRef must
        ' therefore be set before DataSets, because later changes never reach the existing
        ' view.
        If e.Property Is DataSetsProperty Then
            If e.NewValue Is Nothing Then
                SetValue(DataViewProperty, Nothing)
            Else
                ' Each change replaces the view, so filters added to the previous view are not
                ' carried over.
                Dim view As New DataView()
                ' DataSets is assigned before the refs, so the table is resolved three times
                ' and the last resolution uses both refs. A Nothing ref becomes an empty
                ' string in the view.
                view.DataSets = CType(e.NewValue, DataSetDictionary)
                view.DataSetRef = _dataSetRef
                view.DataTableRef = _dataTableRef
                SetValue(DataViewProperty, view)
            End If
        End If
    End Sub

    Private _dataSetRef As String
    ''' <summary>
    ''' Gets or sets the identifier of the data set that holds the table to be displayed.
    ''' </summary>
    Public Property DataSetRef() As String
        Get
            Return _dataSetRef
        End Get
        Set(value As String)
            _dataSetRef = value
        End Set
    End Property

    Private _dataTableRef As String
    ''' <summary>
    ''' Gets or sets the identifier of the data table to be displayed.
    ''' </summary>
    Public Property DataTableRef() As String
        Get
            Return _dataTableRef
        End Get
        Set(value As String)
            _dataTableRef = value
        End Set
    End Property

    ''' <summary>
    ''' The CLR property is read-only, and this class writes the value only from
    ''' OnPropertyChanged.
    ''' </summary>
    Public Shared ReadOnly DataViewProperty As DependencyProperty =
    DependencyProperty.Register("DataView",
    GetType(DataView),
    GetType(SolbeLia.Data.DataViewSource),
    New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Gets the DataView object.
    ''' </summary>
    Public ReadOnly Property DataView() As DataView
        Get
            Return CType(GetValue(DataViewProperty), DataView)
        End Get
    End Property

End Class
