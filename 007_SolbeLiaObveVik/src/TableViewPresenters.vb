
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of ConfigurationColumnPresenter, ComponentColumnPresenter, ComponentCountColumnPresenter, PrintModeOutputColumnPresenter.
    ''' </summary>
    Public MustInherit Class TableViewColumnPresenter
        Inherits SolbeLia.Library.PresenterBase

        Public Overridable ReadOnly Property Name As String
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Base of VariableColumnPresenter.
    ''' </summary>
    Public MustInherit Class ValueColumnPresenter
        Inherits TableViewColumnPresenter

        Public Overridable ReadOnly Property Name As String
            Get
                Return Nothing
            End Get
        End Property
        Friend Overridable Function GetValue(tableItem As TableViewItemPresenter) As Object
            Return Nothing
        End Function
        Friend Overridable Sub SetValue(tableItem As TableViewItemPresenter, value As Object)
        End Sub
    End Class

    ''' <summary>
    ''' Base of BomGroupPresenter, ConfigurationGroupPresenter.
    ''' </summary>
    Public MustInherit Class TableViewGroupPresenter
        Inherits SolbeLia.Library.PresenterBase

        Protected Overridable Sub OnSelectedItemChanged()
        End Sub
        Protected Overridable Sub OnSelectedItemsChanged()
        End Sub
        Public Overridable Sub AddItem(item As TableViewItemPresenter)
        End Sub
        Public Overridable Sub Activate()
        End Sub
        Public Overridable Sub Deactivate()
        End Sub
    End Class

    ''' <summary>
    ''' Base of CopyModeItemItemPresenter.
    ''' </summary>
    Public MustInherit Class ItemItemPresenter
        Inherits TableViewItemPresenter

    End Class

End Namespace
