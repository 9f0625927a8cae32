' Presents one table item definition as a table row. On construction it builds one assignment
' presenter per assignment definition, and the default indexer finds a cell among them by variable
' name. The cell list is built once, so assignments added to the definition later do not appear in
' it.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class ItemDefinitionPresenter
  Inherits PresenterBase

  Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, itemDefinition As TableItemDefinitionSection)
    MyBase.New(serviceContainer)
    _itemDefinition = itemDefinition
    CreateColumns()
  End Sub

  Friend ReadOnly Property Definition As TableItemDefinitionSection
    Get
      Return _itemDefinition
    End Get
  End Property

  Public ReadOnly Property VariableNames As IEnumerable(Of String)
    Get
      ' Assignments without a target variable are left out. The query is deferred, so it rereads
      ' the definition on each enumeration.
      Return _itemDefinition.AssignmentDefinitions.Where(Function(ad) ad.Variable IsNot Nothing).Select(Function(ad) ad.Variable.Name)
    End Get
  End Property

  Private _tableColumns As New List(Of AssignmentPresenter)
  Private _itemDefinition As TableItemDefinitionSection

  Public ReadOnly Property Classification As String
    Get
      Return _itemDefinition.Classification.DisplayName
    End Get
  End Property

  Default Public ReadOnly Property Variable(name As String) As AssignmentPresenter
    Get
      Return _tableColumns.Where(Function(ap) ap.VariableName = name).Select(Function(ap) ap).FirstOrDefault()
    End Get
  End Property

  Private Sub CreateColumns()
    For Each column In Definition.AssignmentDefinitions
      _tableColumns.Add(New AssignmentPresenter(ServiceContainer, column))
    Next
  End Sub
End Class
