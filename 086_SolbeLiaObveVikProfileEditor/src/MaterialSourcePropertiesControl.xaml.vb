' Builds the table choices for a material source from the data set named by the DataSetRef
' attribute of its parent parameter. Every rxd DataTable in the whole document whose parent's Id
' equals that name contributes an Id/Name pair. A blank pair is put first. The list is exposed
' through DataTables and recomputed on each DataContext change.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Xml.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports <xmlns:rxd="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">


Partial Public Class MaterialSourcePropertiesPanel
    Inherits UserControl

    Public Shared ReadOnly DataTablesProperty As DependencyProperty = DependencyProperty.Register("DataTables", _
                                                                                                          GetType(IEnumerable), _
                                                                                                          GetType(MaterialSourcePropertiesPanel), _
                                                                                                          New FrameworkPropertyMetadata(Nothing))
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is FrameworkElement.DataContextProperty Then UpdateTables()
    End Sub

    Private Sub UpdateTables()
        ' DataTables stays Nothing when there is no source element or no DataSetRef.
        Dim tables As IEnumerable = Nothing


        Dim materialSource As XElement = TryCast(DataContext, XElement)
        If materialSource IsNot Nothing Then
            Dim parameter As XElement = materialSource.Parent

            Dim dataSetName As String = parameter.@DataSetRef
            If Not String.IsNullOrEmpty(dataSetName) Then
                ' String.Equals returns False for a parent without an Id, so such tables are
                ' skipped.
                Dim sets = _
                    parameter.Document.Root...<rxd:DataTable> _
                         .Where(Function(e) String.Equals(e.Parent.@Id, dataSetName)) _
                         .Select(Function(dt) New With {.Id = dt.@Id, .Name = dt.@Name}) _
                         .ToList
                ' A leading blank pair lets the user pick no table. With matching tables X and Y,
                ' the list is blank, X, Y.
                sets.Insert(0, New With {.Id = String.Empty, .Name = String.Empty})
                tables = sets
            End If
        End If
        SetValue(DataTablesProperty, tables)
    End Sub
    ''' <summary>
    ''' Items are anonymous objects, so bindings reach them by the Id and Name property paths.
    ''' </summary>
    Public ReadOnly Property DataTables As IEnumerable
        Get
            Return GetValue(DataTablesProperty)
        End Get
    End Property
End Class
