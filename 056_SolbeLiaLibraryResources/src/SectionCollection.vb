' Keeps an observable list of Section objects in step with the child elements of one parent XML
' element, applying each change to the XML after the base class has raised its event. The name
' indexer finds a section or, by default, creates and adds one, whose element the Add handler then
' attaches. Clearing takes two steps: ClearItems saves the items and the Reset handler detaches
' their elements.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Xml.Linq
Imports SolbeLia.Library.Xml

Partial Public Class SectionCollection
    Inherits ObservableCollection(Of Section)

    Private ReadOnly _parentElement As XElement
    Private ReadOnly _stringResource As StringResource
    Private _clearedItems As List(Of Section)

    Protected Overrides Sub ClearItems()
        ' A Reset event carries no old items, so the sections are copied here before the base
        ' clears them, and the Reset case reads and then drops this list.
        _clearedItems = New List(Of Section)(Me)
        MyBase.ClearItems()
    End Sub

    Protected Overrides Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
        MyBase.OnCollectionChanged(e)

        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                ' This allows editing of nested childNodes and their newly added child nodes
                For Each nodeObject In e.NewItems
                    Dim node = CType(nodeObject, Section)
                    ' AddFirst puts the element before every existing child, strings included, so
                    ' sections added one after another appear in the XML in reverse order.
                    _parentElement.AddFirst(node.Element)
                Next
                Exit Select

            Case NotifyCollectionChangedAction.Remove
                For Each nodeObject In e.OldItems
                    CType(nodeObject, Section).Element.Remove()
                Next

            Case NotifyCollectionChangedAction.Reset
                ' Reset removes only the elements of the cleared sections, so the strings that
                ' share the parent element stay in place.
                If _clearedItems IsNot Nothing Then
                    For Each node In _clearedItems
                        node.Element.Remove()
                    Next
                    _clearedItems = Nothing
                End If
                Exit Select
        End Select
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal name As String, Optional ByVal create As Boolean = True) As Section
        Get
            ' String.Equals here is ordinal and case-sensitive, and with create False a missing
            ' name yields Nothing instead of a new section.
            Dim sectionGroup = From s In Me Where s.Name.Equals(name)
            Dim createdNodes = From s In sectionGroup Select s

            Dim node As Section = Nothing
            If createdNodes.Count > 0 Then
                node = createdNodes.First()
            Else
                If create Then
                    node = New Section(name, _stringResource)
                    Add(node)
                End If
            End If
            Return node
        End Get
    End Property
End Class
