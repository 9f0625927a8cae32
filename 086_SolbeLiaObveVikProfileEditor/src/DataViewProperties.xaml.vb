' Lists the DataTable Ids that a data view can reference, drawn from the view element's parent.
' The list is refreshed on every DataContext change and exposed through TableNames for combo box
' binding. The combo box's current text is preserved across the refresh.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.Linq
Imports <xmlns:rxn="http://www.solbelia.com/Schemas/ObveVik/Profile.2009.0.1.xsd">


Partial Public Class DataViewProperties
    Inherits UserControl

    ''' <summary>
    ''' Starts as Nothing until the first DataContext change sets an array.
    ''' </summary>
    Public Shared ReadOnly TableNamesProperty As DependencyProperty = DependencyProperty.Register("TableNames", _
                                                                                                     GetType(String()), _
                                                                                                     GetType(DataViewProperties), _
                                                                                                     New FrameworkPropertyMetadata(Nothing))
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is FrameworkElement.DataContextProperty Then UpdateTables()
    End Sub

    Private Sub UpdateTables()
        ' An empty array is published when the DataContext is not an XElement.
        Dim tableNames As String() = {}
        Dim view As XElement = TryCast(DataContext, XElement)
        If view IsNot Nothing Then
            Dim tableSet As XElement = view.Parent
            ' Only the parent's direct DataTable children count. For a parent holding tables "A"
            ' and "B", the result is {"A", "B"}.
            tableNames = (From t In tableSet.<rxn:DataTable> Select t.@Id).ToArray
        End If

        ' The text is restored after SetValue so the swap of the list doesn't lose the user's
        ' choice.
        Dim comboText As String = String.Empty
        If TableComboBox IsNot Nothing Then _
            comboText = TableComboBox.Text
        SetValue(TableNamesProperty, tableNames)
        If TableComboBox IsNot Nothing Then _
            TableComboBox.Text = comboText
    End Sub

    Public ReadOnly Property TableNames As String()
        Get
            Return GetValue(TableNamesProperty)
        End Get
    End Property
End Class
