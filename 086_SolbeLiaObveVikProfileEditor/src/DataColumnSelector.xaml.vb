' A WPF user control that fills three pick lists (data files, query parameters and columns) from
' the XML profile held by the ProfileEditor in its DataContext. The constructor binds SelectedItem
' to the DataContext's SelectedItem, and each change to that property runs UpdateDataFiles,
' UpdateQueryParameters and UpdateColumns in turn. Each update publishes a list of Name/Id pairs
' through a dependency property, with a blank entry first. Each update also keeps the text already
' typed in its combo box.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports SolbeLia.ObveVik.Profile
Imports System.Xml.Linq
Partial Public Class DataColumnSelector
    Inherits UserControl

    ''' <summary>
    ''' Holds the element selected in the editor and is fed only by the binding set up in the
    ''' constructor. A change to it starts the refresh in OnPropertyChanged.
    ''' </summary>
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(XElement), GetType(DataColumnSelector), New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' The list properties are set only through SetValue inside this class, and their CLR wrappers
    ''' below are read-only.
    ''' </summary>
    Public Shared ReadOnly ColumnsProperty As DependencyProperty = DependencyProperty.Register("Columns", GetType(IEnumerable), GetType(DataColumnSelector), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly DataFilesProperty As DependencyProperty = DependencyProperty.Register("DataFiles", GetType(IEnumerable), GetType(DataColumnSelector), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly QueryParametersProperty As DependencyProperty = DependencyProperty.Register("QueryParameters", GetType(IEnumerable), GetType(DataColumnSelector), New FrameworkPropertyMetadata(Nothing))

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim SelectedItemBinding As New Binding("DataContext.SelectedItem")

        SelectedItemBinding.Source = Me

        SetBinding(SelectedItemProperty, SelectedItemBinding)
    End Sub

    Public ReadOnly Property Editor() As ProfileEditor
        Get
            Return TryCast(DataContext, ProfileEditor)
        End Get
    End Property

    Public ReadOnly Property SelectedItem() As XElement
        Get
            Return GetValue(SelectedItemProperty)
        End Get
    End Property

    Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' Only SelectedItem triggers a rebuild, so a change to the profile document alone does not
        ' refresh the lists until the selection moves.
        If e.Property Is SelectedItemProperty Then
            UpdateDataFiles()
            UpdateQueryParameters()
            UpdateColumns()
        End If
    End Sub

    Private Sub UpdateDataFiles()
        Dim TextFileName As XName
        Dim XmlFileName As XName

        With XNamespace.Get("http://www.solbelia.com/Schemas/Data.1.1.0.xsd")
            TextFileName = .GetName("TextFile")

            XmlFileName = .GetName("XmlFile")
        End With

        Dim NameName As XName
        Dim IdName As XName

        With XNamespace.Get("")
            NameName = .GetName("Name")

            IdName = .GetName("Id")
        End With

        Dim AllElements As New List(Of XElement)

        Dim TextFileElements As IEnumerable(Of XElement)
        Dim XmlFileElements As IEnumerable(Of XElement)

        If Editor IsNot Nothing Then
            ' Matches TextFile and XmlFile elements at any depth under the profile root, in the
            ' data schema namespace. Name and Id are read from attributes that have no namespace.
            TextFileElements = From e In Editor.Profile.Document.Root.Descendants(TextFileName)

            XmlFileElements = From e In Editor.Profile.Document.Root.Descendants(XmlFileName)

            AllElements.AddRange(TextFileElements)
            AllElements.AddRange(XmlFileElements)
        End If

        Dim DataFilesList = (From e In AllElements Select New With {.Name = e.AttributeValue(NameName), .Id = e.AttributeValue(IdName)}).ToList()
        ' Index 0 is always an empty Name/Id pair, so the combo box can show "no data file". With
        ' no editor, the list holds only this entry.
        DataFilesList.Insert(0, New With {.Name = String.Empty, .Id = String.Empty})

        Dim CurrentText As String = String.Empty

        If DataFileComboBox IsNot Nothing Then
            ' The typed text is saved before the items source is replaced and written back
            ' afterwards, so the user's text survives the new list.
            CurrentText = DataFileComboBox.Text
        End If

        SetValue(DataFilesProperty, DataFilesList)

        If DataFileComboBox IsNot Nothing Then
            DataFileComboBox.Text = CurrentText
        End If
    End Sub

    Private Sub UpdateQueryParameters()
        Dim ParameterName As XName

        With XNamespace.Get("http://www.solbelia.com/Schemas/Data.1.1.0.xsd")

            ParameterName = .GetName("Parameter")
        End With

        Dim NameName As XName
        Dim IdName As XName

        With XNamespace.Get("")
            NameName = .GetName("Name")

            IdName = .GetName("Id")
        End With

        Dim AllElements As New List(Of XElement)

        Dim ParameterElements As IEnumerable(Of XElement)

        If Editor IsNot Nothing Then
            ParameterElements = From e In Editor.Profile.Document.Root.Descendants(ParameterName)

            AllElements.AddRange(ParameterElements)
        End If

        Dim QueryParameterList = (From e In AllElements Select New With {.Name = e.AttributeValue(NameName), .Id = e.AttributeValue(IdName)}).ToList()
        ' Same blank first entry as the data file list, and the same save and restore of the combo
        ' text around SetValue.
        QueryParameterList.Insert(0, New With {.Name = String.Empty, .Id = String.Empty})

        Dim CurrentText As String = String.Empty

        If QueryParameterComboBox IsNot Nothing Then
            CurrentText = QueryParameterComboBox.Text
        End If

        SetValue(QueryParametersProperty, QueryParameterList)

        If QueryParameterComboBox IsNot Nothing Then
            QueryParameterComboBox.Text = CurrentText
        End If
    End Sub

    Private Sub UpdateColumns()
        Dim DataSetRefName As XName
        Dim DataTableRefName As XName

        With XNamespace.Get("")
            DataSetRefName = .GetName("DataSetRef")

            DataTableRefName = .GetName("DataTableRef")
        End With


        Dim ColumnName As XName

        With XNamespace.Get("http://www.solbelia.com/Schemas/Data.1.1.0.xsd")

            ColumnName = .GetName("Column")
        End With

        Dim IdName As XName
        Dim NameName As XName

        With XNamespace.Get("")
            IdName = .GetName("Id")

            NameName = .GetName("Name")
        End With

        Dim AllElements As New List(Of XElement)

        Dim ColumnElements As IEnumerable(Of XElement)

        If Editor IsNot Nothing Then
            ' This reads the editor's SelectedItem directly, which is the same value the
            ' SelectedItem binding tracks.
            Dim SelectedDataSet As XElement = Editor.SelectedItem

            If SelectedDataSet IsNot Nothing Then
                ' The selected element's parent is treated as the data table node, and its
                ' DataSetRef and DataTableRef attributes name the table whose columns are listed.
                Dim SelectedDataTable As XElement = SelectedDataSet.Parent

                Dim DataSetRefValue As String = SelectedDataTable.AttributeValue(DataSetRefName)

                Dim DataTableRefValue As String = SelectedDataTable.AttributeValue(DataTableRefName)

                ' With no DataTableRef, no columns are gathered and the list holds only the blank
                ' entry.
                If Not String.IsNullOrEmpty(DataTableRefValue) Then
                    ' A Column qualifies when its grandparent's Id equals DataTableRef and its
                    ' great-grandparent's Id equals DataSetRef. For example, with DataSetRef "S1"
                    ' and DataTableRef "T1", it would be Column under some element, under an
                    ' element with Id "T1", under an element with Id "S1". Both tests run for
                    ' every column, because And does not short-circuit.
                    ColumnElements = From e In SelectedDataTable.Document.Root.Descendants(ColumnName) Where (e.Parent.Parent.Parent.AttributeValue(IdName).Equals(DataSetRefValue)) And (e.Parent.Parent.AttributeValue(IdName).Equals(DataTableRefValue)) Select e

                    AllElements.AddRange(ColumnElements)
                End If
            End If
        End If

        Dim ColumnList = (From e In AllElements Select New With {.Name = e.AttributeValue(NameName), .Id = e.AttributeValue(IdName)}).ToList()
        ColumnList.Insert(0, New With {.Name = String.Empty, .Id = String.Empty})

        Dim CurrentText As String = String.Empty

        If ColumnComboBox IsNot Nothing Then
            CurrentText = ColumnComboBox.Text
        End If

        SetValue(ColumnsProperty, ColumnList)

        If ColumnComboBox IsNot Nothing Then
            ColumnComboBox.Text = CurrentText
        End If
    End Sub

    Public ReadOnly Property Columns As IEnumerable
        Get
            Return GetValue(ColumnsProperty)
        End Get
    End Property

    Public ReadOnly Property DataFiles As IEnumerable
        Get
            Return GetValue(DataFilesProperty)
        End Get
    End Property

    Public ReadOnly Property QueryParameters As IEnumerable
        Get
            Return GetValue(QueryParametersProperty)
        End Get
    End Property

    Private Sub CheckBox_Checked(sender As Object, e As RoutedEventArgs)
        ' Index 0 is the blank entry, so checking the box clears the column choice before the
        ' panel is locked.
        ColumnComboBox.SelectedIndex = 0

        ColumnPanel.IsEnabled = False
    End Sub

    Private Sub CheckBox_Unchecked(sender As Object, e As RoutedEventArgs)
        ' Unchecking only re-enables the panel, and the column choice stays cleared.
        ColumnPanel.IsEnabled = True
    End Sub
End Class
