Imports System.Collections.ObjectModel
Imports System.Xml.Linq
Imports <xmlns:pl="http://www.solbelia.com/Schemas/Cad/ParameterLink.1.1.0.xsd">

''' <summary>
''' One way of building a linked parameter's value, read from a pl:ParameterLinkType element: an Id,
''' a Name and the pl:ParameterLinkItem elements whose values are joined in order. Source is a copy
''' of that element, so the selections stored in it never change the definitions it came from.
''' </summary>
Public Class ParameterLinkType

    Private _parent As ParameterLink
    Private _source As XElement
    Private _items As New List(Of ParameterLinkItem)
    Private _clearingSelections As Boolean = False

    ''' <summary>
    ''' Raised when the selections of an item change, and once after ClearSelections.
    ''' </summary>
    Public Event ContentChanged As EventHandler

    Public Event RequestChangeFocus As RequestChangeFocusEventHandler

    Public Sub New(ByVal parent As ParameterLink, ByVal source As XElement)
        _parent = parent
        _source = New XElement(source)

        ' Items of a type other than Text or Selection are skipped.
        For Each element As XElement In _source.<pl:ParameterLinkItem>
            Dim item As ParameterLinkItem = ParameterLinkItem.Create(Me, element)
            If item IsNot Nothing Then
                _items.Add(item)
            End If
        Next
    End Sub

    Public ReadOnly Property Parent() As ParameterLink
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property Source() As XElement
        Get
            Return _source
        End Get
    End Property

    Public ReadOnly Property Id() As String
        Get
            Return _source.@Id
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _source.@Name
        End Get
    End Property

    Public ReadOnly Property Items() As ReadOnlyCollection(Of ParameterLinkItem)
        Get
            Return _items.AsReadOnly()
        End Get
    End Property

    ''' <summary>
    ''' Empties every selection item and makes none active.
    ''' </summary>
    Public Sub ClearSelections()
        _clearingSelections = True
        Try
            For Each item As ParameterLinkSelection In _items.OfType(Of ParameterLinkSelection)()
                item.IsActive = False
                item.Selections.Clear()
            Next
        Finally
            _clearingSelections = False
        End Try

        OnContentChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Makes the first selection item active and asks for the focus to move to it; a type without
    ''' selection items does nothing.
    ''' </summary>
    Public Sub ActivateFirstSelection()
        Dim first As ParameterLinkSelection = _items.OfType(Of ParameterLinkSelection)().FirstOrDefault()
        If first IsNot Nothing Then
            first.IsActive = True
            OnRequestChangeFocus(New RequestChangeFocusEventArgs(first))
        End If
    End Sub

    Friend Sub OnContentChanged(ByVal e As EventArgs)
        If Not _clearingSelections Then
            RaiseEvent ContentChanged(Me, e)
        End If
    End Sub

    Protected Overridable Sub OnRequestChangeFocus(ByVal e As RequestChangeFocusEventArgs)
        RaiseEvent RequestChangeFocus(Me, e)
    End Sub

    ''' <summary>
    ''' The name, or an empty string for the "no link" type, which has none.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return If(Name, String.Empty)
    End Function

End Class
