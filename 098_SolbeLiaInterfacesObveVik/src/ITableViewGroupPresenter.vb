Imports SolbeLia.Interfaces.Application

''' <summary>
''' Defines the interface for a table view group presenter which is responsible for ordering the presentation of table view items and grouping them based on their form.
''' </summary>
Public Interface ITableViewGroupPresenter
    Inherits IPresenter

#Region "Properties"
    ''' <summary>
    ''' The header string to append to this pane.
    ''' </summary>
    ReadOnly Property Header As String

    ''' <summary>
    ''' List of string columns to append to the superior of this pane.
    ''' </summary>
    ReadOnly Property Columns As List(Of String)

    ''' <summary>
    ''' Enumerates the items in the presentation considering the pane activation state.
    ''' </summary>
    ReadOnly Property Items As IEnumerable(Of ITableViewItemPresenter)

    ''' <summary>
    ''' Enumerates the item currently selected in this pane.
    ''' </summary>
    ReadOnly Property SelectedItems As IEnumerable(Of ITableViewItemPresenter)

    ''' <summary>
    ''' The state of activation of the pane.
    ''' </summary>
    ReadOnly Property IsActivated As Boolean
#End Region

#Region "Procedures"
    ''' <summary>
    ''' Sets the activation state to true.
    ''' </summary>
    Sub Activate()

    ''' <summary>
    ''' Sets the activation state to false.
    ''' </summary>
    Sub Deactivate()
#End Region

End Interface
