#Region "Imports"
Imports System.ComponentModel
Imports System.Xml.Linq
Imports System.Runtime.CompilerServices
Imports <xmlns:d="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

#End Region

#Region "Types"

'''	<summary>
'''	Interaction logic for QueryPropertiesControl.xaml
'''	</summary>
Partial Public Class QueryDataSourcePropertiesControl : Inherits UserControl

#Region "Construction"
    '''	<summary>
    '''	Initializes a new instance.
    '''	</summary>
    Public Sub New()

        ' Initialize the UI components.
        InitializeComponent()

    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Only UpdateTables sets this, through SetValue, because the CLR wrapper has no setter.
    ''' </summary>
    Public Shared ReadOnly TablesProperty As DependencyProperty =
DependencyProperty.Register("Tables", GetType(System.Collections.IEnumerable), GetType(QueryDataSourcePropertiesControl),
                        New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property Tables As System.Collections.IEnumerable
        Get
            Return GetValue(TablesProperty)
        End Get
    End Property

#End Region

#Region "Methods"

#Region "Override"
    '''	<summary>
    '''	Invokes the <see cref="FrameworkElement.DataContextChanged"/> event
    '''	when the <see cref="FrameworkElement.DataContext"/> dependency property
    '''	value changes.
    '''	</summary>
    ''' <param name="e">The event information.</param>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)

        ' Call the base implementation.
        MyBase.OnPropertyChanged(e)

        ' Only a DataContext change rebuilds the table list. Changes to the document
        ' afterwards are not picked up until the next one.
        If e.Property Is FrameworkElement.DataContextProperty Then
            ' Update table names.
            UpdateTables()

        End If

    End Sub
#End Region

    '''	<summary>
    '''	Updates the tables in the query property uis.
    '''	</summary>
    Private Sub UpdateTables()

        ' This stays Nothing when the context is not an XElement or has no DataSetRef, so the
        ' list is cleared in both cases.
        Dim tables As System.Collections.IEnumerable = Nothing

        ' Get the xml element.
        Dim selectedElement As XElement = TryCast(DataContext, XElement)

        If selectedElement IsNot Nothing Then

            ' The data set reference is read from the parent of the selected element, so the
            ' selected element must have a parent.
            Dim parentElement As XElement = selectedElement.Parent

            ' Get query definition id.
            Dim dataSetDefinitionId As String = parentElement.@DataSetRef
            ' This takes every d:DataTable at any depth whose direct parent's Id equals the
            ' reference. The ordinal, case-sensitive match follows String.Equals, and ToArray
            ' fixes the result at this moment.
            If Not String.IsNullOrEmpty(dataSetDefinitionId) Then

                ' Get the tables of the data set.
                tables =
                    (From e1 In parentElement.Document.Root...<d:DataTable>
                        Where String.Equals(e1.Parent.@Id, dataSetDefinitionId)
                        Select e1).ToArray()

            End If

        End If

        ' Set value.
        SetValue(QueryDataSourcePropertiesControl.TablesProperty, tables)


    End Sub

#End Region

End Class

#End Region
