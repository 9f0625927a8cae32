' Fills the filter editor's column list from the profile XML whenever the control's DataContext
' changes. The DataContext is a filter element. Its parent table's DataTableRef attribute names a
' table, and the column Ids under that table are searched for among the grandparent's descendants.
' The Ids are published through the Columns dependency property, which the XAML can bind to. The
' combo box text is carried across the swap of that list.
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.ProfileEditor.NumberSeriesEditor
Imports <xmlns:rxn="http://www.solbelia.com/Schemas/ObveVik/Profile.2009.0.1.xsd">


Partial Public Class DataFilterProperties
    Inherits UserControl

    ''' <summary>
    ''' Starts as Nothing and only becomes an array after the first DataContext change.
    ''' </summary>
    Public Shared ReadOnly ColumnsProperty As DependencyProperty = DependencyProperty.Register("Columns", _
                                                                                                        GetType(String()), _
                                                                                                        GetType(DataFilterProperties), _
                                                                                                        New FrameworkPropertyMetadata(Nothing))
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is FrameworkElement.DataContextProperty Then UpdateColumns()
    End Sub

    Private Sub UpdateColumns()
        ' An empty array, not Nothing, is published when there is no filter element or no table
        ' reference.
        Dim colNames As String() = {}
        Dim filter As XElement = TryCast(DataContext, XElement)
        If filter IsNot Nothing Then
            Dim table As XElement = filter.Parent
            Dim tableSet As XElement = filter.Parent.Parent
            Dim tableName As String = table.@DataTableRef
            ' A column matches when its grandparent's Id equals the reference. For example,
            ' DataTableRef "T1" keeps only the DataColumns two levels under the element with Id
            ' "T1".
            If Not String.IsNullOrEmpty(tableName) Then _
                colNames = (From col In tableSet...<rxn:DataColumn> _
                                Where col.Parent.Parent.@Id.Equals(tableName) _
                                Select col.@Id).ToArray
        End If

        ' The text is saved and restored around SetValue so the user's entry survives the list
        ' replacement. The combo box field is checked because it may not be connected yet.
        Dim comboText As String = String.Empty
        If ColumnComboBox IsNot Nothing Then _
            comboText = ColumnComboBox.Text
        SetValue(ColumnsProperty, colNames)
        If ColumnComboBox IsNot Nothing Then _
            ColumnComboBox.Text = comboText
    End Sub

    Public ReadOnly Property Columns As String()
        Get
            Return GetValue(ColumnsProperty)
        End Get
    End Property

End Class
