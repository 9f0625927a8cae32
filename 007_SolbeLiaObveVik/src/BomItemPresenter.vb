' Presents one component as a level-0 bill-of-materials row with child rows under it: a
' model-properties row, plus a referenced-configuration row when the component has no Feature.
' Selecting a child row passes the component Id and the child's Id to the selection manager and
' refreshes the mode's UI. Deselecting a child row removes that pair. Selecting this row selects
' only the model-properties child, but deselecting clears both children. UpdateHybridValue copies
' a parameter value into this row from the configuration child when it has one, otherwise from the
' model-properties child.
Option Explicit On

Imports Microsoft.Practices.Unity
Imports SolbeLia.Interfaces.Application.LoggingService
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
    Public Class BomItemPresenter
        Inherits TableViewItemPresenter

#Region "Constructors"

        ''' <summary>
        ''' Builds the child rows at once, so ModelPropertiesItem is never Nothing after
        ''' construction, while ReferencedConfigurationItem stays Nothing for components that have a
        ''' Feature.
        ''' </summary>
        Public Sub New(ByVal tableView As TableViewPresenter, ByVal parent As TableViewGridPresenter, ByVal component As Component)
            MyBase.New(parent)
            _tableView = tableView

            _component = component

            Id = component.Id
            Level = 0

            _items = New ObservableCollection(Of TableViewItemPresenter)


            ' A Feature takes precedence over the document type, so a feature-backed assembly
            ' still gets the CutListItem icon.
            If component.Feature IsNot Nothing Then
                IconResourceKey = "CutListItem"
            ElseIf component.DocumentType = DocumentType.Assembly Then
                IconResourceKey = "Assembly"
            Else
                IconResourceKey = "Part"
            End If

            ' The model-properties child reuses this row's icon key and passes an empty
            ' configuration string.
            _modelPropertiesItem = New BomSubItemPresenter(parent, Me, IconResourceKey, String.Empty)
            _items.Add(ModelPropertiesItem)

            ' Only non-feature components get a configuration child, so Deselect and
            ' UpdateHybridValue must check it for Nothing.
            If component.Feature Is Nothing Then
                _referencedConfigurationItem = New BomSubItemPresenter(parent, Me, "Configuration", _component.ReferencedConfigurationName)
                _items.Add(ReferencedConfigurationItem)

            End If

        End Sub

#End Region

#Region "Properties"

        Private _tableView As TableViewPresenter
        Public ReadOnly Property TableView As TableViewPresenter
            Get
                Return _tableView
            End Get
        End Property

        Private _component As Component
        Public ReadOnly Property Component() As Component
            Get
                Return _component
            End Get
        End Property

        ''' <summary>
        ''' UpdateHybridValue looks only at VariableColumnPresenter entries in this list; while it
        ''' is empty, no value is copied.
        ''' </summary>
        Private _columns As New List(Of TableViewColumnPresenter)
        Public ReadOnly Property Columns As List(Of TableViewColumnPresenter)
            Get
                Return _columns
            End Get
        End Property

        Private _items As ObservableCollection(Of TableViewItemPresenter)
        Public ReadOnly Property Items As IEnumerable(Of TableViewItemPresenter)
            Get
                Return _items
            End Get
        End Property

        Private _modelPropertiesItem As TableViewItemPresenter
        Public ReadOnly Property ModelPropertiesItem As TableViewItemPresenter
            Get
                Return _modelPropertiesItem
            End Get
        End Property

        Private _referencedConfigurationItem As TableViewItemPresenter
        Public ReadOnly Property ReferencedConfigurationItem As TableViewItemPresenter
            Get
                Return _referencedConfigurationItem
            End Get
        End Property

#End Region

#Region "Event Handlers"


#End Region

#Region "Internal Functions"

        ''' <summary>
        ''' The child's Select runs first and adds the selection through OnSubItemSelected before
        ''' the base marks this row selected; the configuration child is not selected here.
        ''' </summary>
        Public Overrides Sub [Select]()
            _modelPropertiesItem.Select()

            MyBase.Select()
        End Sub

        ''' <summary>
        ''' Both children are deselected, each removing its own selection entry, before the base
        ''' deselects this row.
        ''' </summary>
        Public Overrides Sub Deselect()
            _modelPropertiesItem.Deselect()

            If _referencedConfigurationItem IsNot Nothing Then
                _referencedConfigurationItem.Deselect()
            End If

            MyBase.Deselect()
        End Sub

#End Region

#Region "Friend Functions"

        ''' <summary>
        ''' Acts only when a variable column's Id equals parameterId, ignoring case. With
        ''' parameterId "material", a column "Material", a configuration child value "Steel" and a
        ''' model value "Aluminum", this row gets "Steel". If the child value is empty or the child
        ''' is absent, it gets "Aluminum".
        ''' </summary>
        Friend Sub UpdateHybridValue(ByVal parameterId As String)
            Dim columnsWithVariableParameterAndRefConfig = From column In _columns
                                                           Where TypeOf column Is VariableColumnPresenter
                                                           Select column
            Dim columnsWithVariableParameter = From column In columnsWithVariableParameterAndRefConfig
                                   Where DirectCast(column, VariableColumnPresenter).Id.Equals(parameterId, StringComparison.InvariantCultureIgnoreCase)
                                   Select column

            If columnsWithVariableParameter.Count > 0 Then
                If ReferencedConfigurationItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(ReferencedConfigurationItem(parameterId)) Then
                    Me(parameterId) = ReferencedConfigurationItem(parameterId)
                Else
                    Me(parameterId) = ModelPropertiesItem(parameterId)
                End If
            End If
        End Sub

#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Called from a child row's Select; records the component Id and child Id pair with the
        ''' selection manager, then refreshes the mode's UI.
        ''' </summary>
        Private Sub OnSubItemSelected(ByVal item As BomSubItemPresenter)
            Dim selectionManagerPresenter = TableView.DocumentManagerModePresenter.SelectionManagerPresenter

            selectionManagerPresenter.AddSelection(Component.Id, item.Id)

            TableView.DocumentManagerModePresenter.UpdateUserInterface()
        End Sub

        Private Sub OnSubItemDeselected(ByVal item As BomSubItemPresenter)
            Dim selectionManagerPresenter = TableView.DocumentManagerModePresenter.SelectionManagerPresenter

            selectionManagerPresenter.RemoveSelection(Component.Id, item.Id)

            TableView.DocumentManagerModePresenter.UpdateUserInterface()
        End Sub

#End Region

#Region "Nested Classes"


        ''' <summary>
        ''' Child row of a BOM item, always created at level 1, whose selection changes reach its
        ''' parent before the base class handles them.
        ''' </summary>
        Public Class BomSubItemPresenter
            Inherits TableViewItemPresenter

#Region "Constructors"

            Public Sub New(ByVal parentGrid As TableViewGridPresenter, ByVal parentItem As BomItemPresenter, ByVal iconResourceKey As String, ByVal configuration As String)
                MyBase.New(parentGrid, iconResourceKey, 1, configuration)

                _parentItem = parentItem

            End Sub

#End Region

#Region "Properties"

            Private _parentItem As BomItemPresenter
            Public ReadOnly Property ParentItem As BomItemPresenter
                Get
                    Return _parentItem
                End Get
            End Property

#End Region

#Region "Methods"

            Public Overrides Sub [Select]()
                _parentItem.OnSubItemSelected(Me)
                MyBase.Select()
            End Sub

            Public Overrides Sub Deselect()
                _parentItem.OnSubItemDeselected(Me)
                MyBase.Deselect()
            End Sub

#End Region


        End Class


#End Region

    End Class
End Namespace
