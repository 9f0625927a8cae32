Imports System.Windows

''' <summary>
''' CanDrop returns a DragDropEffects value, and DragDropEffects.None refuses the drop. CanDrop
''' and Drop both receive keyStates, so modifier keys can change the effect. SerializeToString
''' gives a text form of the item.
''' </summary>
Public Interface IDragDropItem

    ''' <summary>
    ''' Gets the drag-and-drop effects allowed for the item.
    ''' </summary>
    ReadOnly Property AllowedEffects As DragDropEffects

    ''' <summary>
    ''' Determines which effect applies when another item is dropped on this item.
    ''' </summary>
    Function CanDrop(other As IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates) As DragDropEffects

    ''' <summary>
    ''' Drops another item on this item.
    ''' </summary>
    Sub Drop(other As IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates)

    ''' <summary>
    ''' Determines if the item should expand while another item hovers over it.
    ''' </summary>
    Function ShouldExpandOnHover(other As IDragDropItem) As Boolean

    ''' <summary>
    ''' Serializes the item to a string.
    ''' </summary>
    Function SerializeToString() As String

End Interface
