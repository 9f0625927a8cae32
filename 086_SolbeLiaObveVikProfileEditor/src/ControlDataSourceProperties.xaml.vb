' Backs a WPF panel where a control's data source is picked as a data set, then a data table
' within it, then value and display columns within that table. All of these are read from the
' profile XML document held by a ProfileEditor in DataContext. Changing a ref dependency property
' cascades through OnPropertyChanged: a new data set rebuilds the set and table lists, a new table
' rebuilds the table and column lists, and a new column ref rebuilds the column list, after which
' Changed is raised. Each list starts with a blank entry and gains a flagged entry for any current
' ref not found in the document, so a dangling ref stays visible and selectable.
Imports System.ComponentModel
Imports System.Windows
Imports System.Xml.Linq
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

Partial Public Class ControlDataSourcePropertiesControl

    ''' <summary>
    ''' Shadows any inherited member named Changed; it is raised only for edits to the four ref
    ''' properties, not for DataContext or list changes.
    ''' </summary>
    Public Shadows Event Changed As EventHandler

    Protected Overridable Sub OnChanged(ByVal e As EventArgs)
        RaiseEvent Changed(Me, e)
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As System.Windows.DependencyPropertyChangedEventArgs)

        ' A new DataContext only rebuilds the data set list; the table and column lists stay as
        ' they were until a ref changes.
        If e.Property Is FrameworkElement.DataContextProperty Then
            UpdateDataSets()
        End If

        Dim changed As Boolean = False

        If e.Property Is DataSetRefProperty Then
            UpdateDataSets()
            UpdateDataTables()
            changed = True
        End If

        If e.Property Is DataTableRefProperty Then
            UpdateDataTables()
            UpdateDataColumns()
            changed = True
        End If

        If e.Property Is ValueColumnRefProperty OrElse e.Property Is DisplayMemberColumnRefProperty Then
            UpdateDataColumns()
            changed = True
        End If

        If changed Then
            OnChanged(EventArgs.Empty)
        End If

        ' The base call comes last, so Changed listeners run before the framework's own
        ' property-change handling.
        MyBase.OnPropertyChanged(e)
    End Sub

    Private Sub UpdateDataSets()

        Dim editor As ProfileEditor = TryCast(Me.DataContext, ProfileEditor)

        If Not editor Is Nothing Then

            Dim rootElement As XElement = editor.Profile.Document.Root
            ' The descendants axis finds DataSet elements at any depth under the root, not just
            ' direct children.
            Dim dataSetElements = From e In rootElement...<data:DataSet>
            Dim selectedRef As String = DataSetRef

            Dim values = dataSetElements.Select(Function(e) New With {.Name = e.@Name, .Id = e.@Id, .HasWarning = False}).ToList()
            ' The blank entry at index 0 lets the selector show no choice.
            values.Insert(0, New With {.Name = String.Empty, .Id = String.Empty, .HasWarning = False})
            Dim missing = From x In values Where x.Id = selectedRef

            ' VB string equality treats Nothing as equal to an empty string, so an unset ref
            ' matches the blank entry and adds no warning row. Otherwise a ref absent from the
            ' document is inserted at index 1 with HasWarning set; for example, Ids A and B with
            ' ref C give [blank, C (warning), A, B].
            If missing.Count = 0 Then values.Insert(1, New With {.Name = selectedRef, .Id = selectedRef, .HasWarning = True})
            SetValue(DataSetsProperty, values.ToArray())
            ' Writes back the ref captured before the list was replaced. WPF raises no property
            ' change for an equal value, so this does not re-enter OnPropertyChanged.
            DataSetRef = selectedRef
        End If

    End Sub

    Private Sub UpdateDataTables()

        Dim editor As ProfileEditor = TryCast(Me.DataContext, ProfileEditor)

        If Not editor Is Nothing Then

            Dim rootElement As XElement = editor.Profile.Document.Root
            ' Only tables whose direct parent's Id equals DataSetRef are listed. When DataSetRef
            ' is Nothing, Equals returns False, so only the blank entry and a possible warning
            ' entry remain.
            Dim dataSetElements = From e In rootElement...<data:DataTable> Where e.Parent.@Id IsNot Nothing AndAlso e.Parent.@Id.Equals(Me.DataSetRef)
            Dim selectedRef As String = DataTableRef
            Dim values = dataSetElements.Select(Function(e) New With {.Name = e.@Name, .Id = e.@Id, .HasWarning = False}).ToList()
            values.Insert(0, New With {.Name = String.Empty, .Id = String.Empty, .HasWarning = False})

            Dim missing = From x In values Where x.Id = selectedRef
            If missing.Count = 0 Then values.Insert(1, New With {.Name = selectedRef, .Id = selectedRef, .HasWarning = True})
            SetValue(DataTablesProperty, values.ToArray())

            DataTableRef = selectedRef
        End If
    End Sub

    Private Sub UpdateDataColumns()

        Dim editor As ProfileEditor = TryCast(Me.DataContext, ProfileEditor)

        If Not editor Is Nothing Then

            Dim rootElement As XElement = editor.Profile.Document.Root
            ' Columns are matched by the Id of their grandparent element against DataTableRef.
            Dim dataColumnElements = From e In rootElement...<data:Column> Where e.Parent.Parent.@Id.Equals(Me.DataTableRef)
            Dim valueColumnRef2 As String = ValueColumnRef
            Dim displayMemberColumnRef2 As String = DisplayMemberColumnRef
            Dim values = dataColumnElements.Select(Function(e) New With {.Name = e.@Name, .Id = e.@Id, .HasWarning = False}).ToList()
            values.Insert(0, New With {.Name = String.Empty, .Id = String.Empty, .HasWarning = False})

            Dim valueMissing = From x In values Where x.Id = valueColumnRef2
            ' A missing value ref goes in at index 1 first, and a missing display ref then goes in
            ' at index 1 ahead of it. For example, columns X and Y with missing refs V and D give
            ' [blank, D (warning), V (warning), X, Y].
            If valueMissing.Count = 0 Then values.Insert(1, New With {.Name = valueColumnRef2, .Id = valueColumnRef2, .HasWarning = True})

            ' This check runs after the value insert, so when both refs name the same missing Id,
            ' only one warning entry is added.
            Dim displayMemberMissing = From x In values Where x.Id = displayMemberColumnRef2
            If displayMemberMissing.Count = 0 Then values.Insert(1, New With {.Name = displayMemberColumnRef2, .Id = displayMemberColumnRef2, .HasWarning = True})

            SetValue(DataColumnsProperty, values.ToArray())
            ' Both refs are restored after the list swap, as in UpdateDataSets; equal values raise
            ' no property change.
            ValueColumnRef = valueColumnRef2
            DisplayMemberColumnRef = displayMemberColumnRef2
        End If
    End Sub

    ''' <summary>
    ''' The list properties return the entry arrays built by the Update methods; each entry exposes
    ''' Name, Id and HasWarning for binding.
    ''' </summary>
    Public ReadOnly Property DataSets() As IEnumerable
        Get
            Return CType(GetValue(DataSetsProperty), IEnumerable)
        End Get
    End Property

    Public ReadOnly Property DataTables() As IEnumerable
        Get
            Return CType(GetValue(DataTablesProperty), IEnumerable)
        End Get
    End Property

    Public ReadOnly Property DataColumns() As IEnumerable
        Get
            Return CType(GetValue(DataColumnsProperty), IEnumerable)
        End Get
    End Property

    Public Property DataSetRef() As String
        Get
            ' GetValue returns Object, and the implicit narrowing to String relies on Option
            ' Strict being off; the same holds for the other string properties.
            Return GetValue(DataSetRefProperty)
        End Get
        Set(value As String)
            SetValue(DataSetRefProperty, value)
        End Set
    End Property

    Public Property DataSetName() As String
        Get
            Return GetValue(DataSetNameProperty)
        End Get
        Set(value As String)
            SetValue(DataSetNameProperty, value)
        End Set
    End Property


    Public Property DataTableRef() As String
        Get
            Return GetValue(DataTableRefProperty)
        End Get
        Set(value As String)
            SetValue(DataTableRefProperty, value)
        End Set
    End Property

    Public Property DataTableName() As String
        Get
            Return GetValue(DataTableNameProperty)
        End Get
        Set(value As String)
            SetValue(DataTableNameProperty, value)
        End Set
    End Property

    Public Property ValueColumnRef() As String
        Get
            Return GetValue(ValueColumnRefProperty)
        End Get
        Set(value As String)
            SetValue(ValueColumnRefProperty, value)
        End Set
    End Property

    Public Property ValueColumnName() As String
        Get
            Return GetValue(ValueColumnNameProperty)
        End Get
        Set(value As String)
            SetValue(ValueColumnNameProperty, value)
        End Set
    End Property

    Public Property DisplayMemberColumnRef() As String
        Get
            Return GetValue(DisplayMemberColumnRefProperty)
        End Get
        Set(value As String)
            SetValue(DisplayMemberColumnRefProperty, value)
        End Set
    End Property

    Public Property DisplayMemberColumnName() As String
        Get
            Return GetValue(DisplayMemberColumnNameProperty)
        End Get
        Set(value As String)
            SetValue(DisplayMemberColumnNameProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Every property defaults to Nothing. Until a ref is set, it matches the blank entry by VB
    ''' string equality, so no warning row appears.
    ''' </summary>
    Public Shared ReadOnly DataSetsProperty As DependencyProperty = DependencyProperty.Register("DataSets", GetType(IEnumerable), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly DataTablesProperty As DependencyProperty = DependencyProperty.Register("DataTables", GetType(IEnumerable), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly DataColumnsProperty As DependencyProperty = DependencyProperty.Register("DataColumns", GetType(IEnumerable), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly DataSetRefProperty As DependencyProperty = DependencyProperty.Register("DataSetRef", GetType(String), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly DataSetNameProperty As DependencyProperty = DependencyProperty.Register("DataSetName", GetType(String), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly DataTableRefProperty As DependencyProperty = DependencyProperty.Register("DataTableRef", GetType(String), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly DataTableNameProperty As DependencyProperty = DependencyProperty.Register("DataTableName", GetType(String), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ValueColumnRefProperty As DependencyProperty = DependencyProperty.Register("ValueColumnRef", GetType(String), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ValueColumnNameProperty As DependencyProperty = DependencyProperty.Register("ValueColumnName", GetType(String), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly DisplayMemberColumnRefProperty As DependencyProperty = DependencyProperty.Register("DisplayMemberColumnRef", GetType(String), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly DisplayMemberColumnNameProperty As DependencyProperty = DependencyProperty.Register("DisplayMemberColumnName", GetType(String), GetType(ControlDataSourcePropertiesControl), New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Handles a routed command. The editor comes from the resource keyed Editor rather than from
    ''' DataContext, and the command parameter is passed to it unchanged. The table and column lists
    ''' are then rebuilt so they reflect the updated document.
    ''' </summary>
    Private Sub UpdateDatasets_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim editor As ProfileEditor = CType(Me.FindResource("Editor"), ProfileEditor)
        editor.UpdateDataSet(e.Parameter, False)
        UpdateDataTables()
        UpdateDataColumns()
        ' Marks the routed command as handled so it does not route further.
        e.Handled = True
    End Sub
End Class
