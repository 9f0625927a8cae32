' Section presenter for a named list backed by a data table. By default, the element's Id
' attribute serves as the data table reference. DataTableElement searches every data set in the
' profile, at any depth, for a DataTable with that Id and returns the first match or Nothing;
' subclasses can override both. Setting Name also updates Header. The context menu adds a delete
' entry that removes the backing table, when one is found, before the base delete runs.
Imports <xmlns:db="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

Public MustInherit Class ListSectionPresenter
    Inherits XmlElementSectionPresenter

    Public Sub New(parent As ProfileSectionPresenter)
        MyBase.New(parent)
    End Sub

    Public Sub New(parent As ProfileSectionPresenter, e As XElement)
        MyBase.New(parent, e)
    End Sub

    Public Overridable Property DataTableRef As String
        Get
            Return Element.@Id
        End Get
        Set(value As String)
            Element.@Id = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return Element.@Name
        End Get
        Set(value As String)
            Element.@Name = value
            Header = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return Element.@Description
        End Get
        Set(value As String)
            Element.@Description = value
        End Set
    End Property

    Friend Overridable ReadOnly Property DataTableElement As XElement
        Get
            ' The descendant axis also matches tables nested below a data set's direct children.
            Return (From e In Root.Profile.DataSets...<db:DataTable> Where e.@Id = DataTableRef Select e).FirstOrDefault()
        End Get
    End Property

    Friend Overloads Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        menu.Children.Add(New DeleteListContextMenuItem(menu))
        Return menu
    End Function
End Class

Public Class DeleteListContextMenuItem
    Inherits DeleteSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent)
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        With DirectCast(Section, ListSectionPresenter)
            If .DataTableElement IsNot Nothing Then .DataTableElement.Remove()
        End With
        MyBase.DoExecute(parameter)
    End Sub
End Class
