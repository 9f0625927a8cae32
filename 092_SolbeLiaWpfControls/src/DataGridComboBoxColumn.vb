Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Data

''' <summary>
''' Represents a System.Windows.Controls.Grid column that enables you to display and edit values from a System.Data.DataTable. This class is intended for use in an WPF application.
''' </summary>
Public Class DataGridComboBoxColumn
    Inherits System.Windows.Controls.DataGridComboBoxColumn
    ''' <summary>
    ''' Identifies the <see cref="DataSets"/> dependency property.
    ''' </summary>
    Public Shared ReadOnly DataSetsProperty As DependencyProperty = DependencyProperty.Register("DataSets", GetType(DataSetDictionary), GetType(DataGridComboBoxColumn), New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' ItemsSource must stay a DataView, because DataSetRef, DataTableRef and DataSets all go
    ''' through it. Replacing it with another type or Nothing makes them fail.
    ''' </summary>
    Public Sub New()
        ItemsSource = New DataView()
    End Sub
    ''' <summary>
    ''' Gets or sets the dictionary containing data sets, identified by name, that will be displayed by UI controls. This is a dependency property.
    ''' </summary>
    Public Property DataSets() As DataSetDictionary
        Get
            Return GetValue(DataSetsProperty)
        End Get
        Set(value As DataSetDictionary)
            SetValue(DataSetsProperty, value)
        End Set
    End Property
    Private ReadOnly Property DataView As DataView
        Get
            Return DirectCast(ItemsSource, DataView)
        End Get
    End Property
    ''' <summary>
    ''' The name of the data set in the <see cref="DataView.DataSets">DataSets</see> dictionary where the data table can be found.
    ''' </summary>
    Public Property DataSetRef() As String
        Get
            ' DataSetRef and DataTableRef are plain properties stored on the view, so they cannot
            ' be binding targets; only DataSets is a dependency property.
            Return DataView.DataSetRef
        End Get
        Set(value As String)
            DataView.DataSetRef = value
        End Set
    End Property
    ''' <summary>
    ''' The name of the table in the data set that holds the data.
    ''' </summary>
    Public Property DataTableRef() As String
        Get
            Return DataView.DataTableRef
        End Get
        Set(value As String)
            DataView.DataTableRef = value
        End Set
    End Property

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is DataSetsProperty Then
            ' Each new dictionary, including Nothing, is forwarded to the view.
            DataView.DataSets = CType(e.NewValue, DataSetDictionary)
        End If
    End Sub

End Class
