' Section presenter for a data source element, together with its delete menu command. A new
' section adds its element to the profile's data sources, and a loaded one reuses the element it
' is given. Both copy Name into Header, and the Name setter keeps the two in step. DataSetElement
' resolves DataSetRef against the profile's data sets and returns Nothing if none matches.
' Deleting a data source first removes that data set, then runs the base delete.
Imports <xmlns:db="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

Public MustInherit Class DataSourceSectionPresenter
    Inherits XmlElementSectionPresenter

    Public Sub New(parent As ProfileSectionPresenter)
        MyBase.New(parent)
        Root.Profile.DataSources.Add(Element)
        Header = Name
    End Sub

    Public Sub New(parent As ProfileSectionPresenter, e As XElement)
        MyBase.New(parent, e)
        Header = Name
    End Sub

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

    Public Property DataSetRef As String
        Get
            Return Element.@DataSetRef
        End Get
        Set(value As String)
            Element.@DataSetRef = value
        End Set
    End Property

    Friend ReadOnly Property DataSetElement As XElement
        Get
            ' This is looked up again on every read, not cached. If several data sets share the
            ' Id, the first one in document order wins.
            Return (From e In Root.Profile.DataSets.<db:DataSet> Where e.@Id = DataSetRef Select e).FirstOrDefault()
        End Get
    End Property

    Friend Overloads Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        menu.Children.Add(New DeleteDataSourceContextMenuItem(menu))
        Return menu
    End Function

End Class

Public Class DeleteDataSourceContextMenuItem
    Inherits DeleteSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent)
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        Dim dataSource = DirectCast(Section, DataSourceSectionPresenter)
        If dataSource.DataSetElement IsNot Nothing Then
            dataSource.DataSetElement.Remove()
        End If
        ' The data set is gone before the base delete runs, so it does not outlive its data
        ' source.
        MyBase.DoExecute(parameter)
    End Sub
End Class
