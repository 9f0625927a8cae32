Imports System.ComponentModel
#Region "Imports"
Imports System.Xml.Linq
Imports System.Runtime.CompilerServices
Imports <xmlns:d="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

#End Region

#Region "Types"

'''	<summary>
'''	Interaction logic for XmlFilePropertiesControl.xaml
'''	</summary>
Partial Public Class XmlFileDataSourcePropertiesControl : Inherits UserControl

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
    ''' Unlike the other data-source panels, this holds the table Id strings rather than the
    ''' DataTable elements.
    ''' </summary>
    Public Shared ReadOnly TableNamesProperty As DependencyProperty =
DependencyProperty.Register("TableNames", GetType(String()), GetType(XmlFileDataSourcePropertiesControl),
                        New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property TableNames() As String()
        Get
            Return CType(GetValue(TableNamesProperty), String())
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

        If e.Property Is FrameworkElement.DataContextProperty Then
            ' Update table names.
            UpdateTables()

        End If

    End Sub
#End Region

    '''	<summary>
    '''	Updates the table names in the xml table name hints box.
    '''	</summary>
    Private Sub UpdateTables()

        ' This starts as an empty array rather than Nothing, so bindings see an empty list
        ' when there is no data set.
        Dim tables As String() = New String(-1) {}

        ' Get the xml element.
        Dim selectedElement As XElement = TryCast(DataContext, XElement)

        If selectedElement IsNot Nothing Then

            Dim parentElement As XElement = selectedElement.Parent

            ' Get query definition id.
            Dim dataSetDefinitionId As String = parentElement.@DataSetRef
            ' Only the Id of each matching DataTable is kept. For example, two tables with Ids
            ' Orders and Lines give the array {"Orders", "Lines"}.
            If Not String.IsNullOrEmpty(dataSetDefinitionId) Then

                ' Update xml table name hints box.
                tables =
                    (From e1 In parentElement.Document.Root...<d:DataTable>
                        Where String.Equals(e1.Parent.@Id, dataSetDefinitionId)
                        Select e1.@Id).ToArray()

            End If

        End If

        ' Preserve text value.
        Dim tableComboBoxText As String = If(TableComboBox IsNot Nothing, TableComboBox.Text, String.Empty)

        ' Set value.
        SetValue(XmlFileDataSourcePropertiesControl.TableNamesProperty, tables)

        ' Restore text value.
        If TableComboBox IsNot Nothing Then
            ' The text was captured before SetValue because replacing the items can change or
            ' clear the combo box's typed text. The Nothing checks cover property changes that
            ' arrive before InitializeComponent has assigned TableComboBox.
            TableComboBox.Text = tableComboBoxText
        End If

    End Sub

#End Region

End Class

#End Region
