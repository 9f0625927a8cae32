#Region "Imports"
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports <xmlns:d="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">


#End Region

#Region "Types"

'''	<summary>
'''	Interaction logic for TextFilePropertiesControl.xaml
'''	</summary>
Partial Public Class TextFileDataSourcePropertiesControl : Inherits UserControl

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
    ''' This is registered under the name "Tables" to match the CLR property, not the field
    ''' name, so bindings must use "Tables".
    ''' </summary>
    Public Shared ReadOnly TableNamesProperty As DependencyProperty =
DependencyProperty.Register("Tables", GetType(System.Collections.IEnumerable), GetType(TextFileDataSourcePropertiesControl),
                        New FrameworkPropertyMetadata(Nothing))


    Public ReadOnly Property Tables As System.Collections.IEnumerable
        Get
            Return GetValue(TableNamesProperty)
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

        ' Only a DataContext change rebuilds the table list, so later document edits stay
        ' unseen until the next change.
        If e.Property Is FrameworkElement.DataContextProperty Then
            ' Update table names.
            UpdateTables()

        End If

    End Sub
#End Region

    '''	<summary>
    '''	Updates the table names in the csv table name hints box.
    '''	</summary>
    Private Sub UpdateTables()

        ' This stays Nothing when the context is not an XElement or has no DataSetRef, which
        ' clears the list.
        Dim tables As System.Collections.IEnumerable = Nothing

        ' Get the xml element.
        Dim selectedElement As System.Xml.Linq.XElement = TryCast(DataContext, System.Xml.Linq.XElement)

        If selectedElement IsNot Nothing Then

            ' The data set reference comes from the parent element, so the selected element
            ' must have a parent.
            Dim parentElement As System.Xml.Linq.XElement = selectedElement.Parent

            ' Get query definition id.
            Dim dataSetDefinitionId As String = parentElement.@DataSetRef
            ' The match is every d:DataTable anywhere in the document whose direct parent's Id
            ' equals the reference, case-sensitively. ToArray freezes the result.
            If Not String.IsNullOrEmpty(dataSetDefinitionId) Then

                ' Get the tables of the data set.
                tables =
                    (From e1 In parentElement.Document.Root...<d:DataTable>
                        Where String.Equals(e1.Parent.@Id, dataSetDefinitionId)
                        Select e1).ToArray()

            End If

        End If

        ' Set value.
        SetValue(TextFileDataSourcePropertiesControl.TableNamesProperty, tables)


    End Sub

#End Region

End Class

#End Region
