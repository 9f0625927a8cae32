' Turns a type schema into a tree of presenters for display. TypeTreePresenter keeps the schema
' and builds one item for its root type, and each item's constructor builds items for its visible
' subtypes, so the whole tree exists once construction returns. All nodes share one service
' container and one localization dictionary. Each node's DisplayName is looked up in that
' dictionary by a key made from the type description, falling back to the type name. The top-level
' Children are those of the root item, not the root itself.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application

Public Class TypeTreePresenter
    Inherits SolbeLia.Library.PresenterBase
    Public Sub New(ByVal serviceContainer As Interfaces.Application.IServiceContainer, ByVal typeTreeSchema As SolbeLia.SoveliaConnector.TypeTreeSchema, ByVal localizationData As IDictionary(Of String, String))
        MyBase.New(serviceContainer)

        _typeTreeSchema = typeTreeSchema
        _localizationData = localizationData

        ' Constructing this item recurses through the entire visible subtype hierarchy.
        _rootTypePresenter = New TypeTreeItemPresenter(serviceContainer, _
                                                       _typeTreeSchema.RootType, _
                                                       _localizationData)
    End Sub

    Public ReadOnly Property LocalizationData As IDictionary(Of String, String)
        Get
            Return _localizationData
        End Get
    End Property

    Private _localizationData As IDictionary(Of String, String)
    Private _typeTreeSchema As SolbeLia.SoveliaConnector.TypeTreeSchema

    Public ReadOnly Property TypeTreeSchema As SolbeLia.SoveliaConnector.TypeTreeSchema
        Get
            Return _typeTreeSchema
        End Get
    End Property

    Public ReadOnly Property RootTypePresenter As TypeTreeItemPresenter
        Get
            Return _rootTypePresenter
        End Get
    End Property

    Public ReadOnly Property Children As IEnumerable(Of TypeTreeItemPresenter)
        Get
            ' The root node is not part of this sequence, so a bound view starts at the first
            ' level below the root.
            Return _rootTypePresenter.Children
        End Get
    End Property

    Private _rootTypePresenter As TypeTreeItemPresenter

    Public ReadOnly Property CreateItemCommand As SimpleCommand
        Get
            Return _createItemCommand
        End Get
    End Property

    Private _createItemCommand As SimpleCommand
End Class

Public Class TypeTreeItemPresenter
    Inherits SolbeLia.Library.PresenterBase
    Public Sub New(ByVal serviceContainer As Interfaces.Application.IServiceContainer, ByVal type As SolbeLia.SoveliaConnector.SoveliaTypeSchema, ByVal localizationData As IDictionary(Of String, String))
        MyBase.New(serviceContainer)
        _type = type
        _localizationData = localizationData
        CreateChildren()
    End Sub

    Private Sub CreateChildren()
        ' A Nothing SubTypes gives an empty array, so Children is never Nothing.
        If (_type.SubTypes Is Nothing) Then
            _children = New TypeTreeItemPresenter() {}
        Else
            ' An invisible subtype is dropped together with its whole subtree, since recursion
            ' only runs for visible ones. ToArray builds the children once here instead of
            ' creating new presenters on every enumeration of Children.
            _children = _type.SubTypes.Where(Function(t) t.Visible) _
                                       .Select(Function(t) New TypeTreeItemPresenter(ServiceContainer, t, _localizationData)) _
                                       .ToArray()
        End If
    End Sub

    Public ReadOnly Property CanBeCreated As Boolean
        Get
            Return _type.CanBeCreated
        End Get
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            ' Example: Description "Part" gives the key "guitree_part". ToLower uses the current
            ' culture, so dictionary keys must be stored in lower case.
            Dim key = String.Format("guitree_{0}", _type.Description.ToLower())
            Dim value As String = Nothing
            ' When the key is missing, the fallback is the type's Name, not its Description.
            If (_localizationData.TryGetValue(key, value)) Then
                Return value
            Else
                Return _type.Name
            End If
        End Get
    End Property

    Public ReadOnly Property LocalizationData As IDictionary(Of String, String)
        Get
            Return _localizationData
        End Get
    End Property

    Private _localizationData As IDictionary(Of String, String)

    Public ReadOnly Property Children As IEnumerable(Of TypeTreeItemPresenter)
        Get
            Return _children
        End Get
    End Property

    Private _children As IEnumerable(Of TypeTreeItemPresenter)

    Public ReadOnly Property Type As SolbeLia.SoveliaConnector.SoveliaTypeSchema
        Get
            Return _type
        End Get
    End Property

    Private _type As SolbeLia.SoveliaConnector.SoveliaTypeSchema
End Class
