' Mirrors an observable list of [String] items onto the string elements inside one section
' element, applying each add, remove, replace and move to the XML after the base class has raised
' its event. ClearItems detaches each string element before the list is emptied, because the Reset
' event does not say which items went. The name indexer returns the first string with that name or
' creates and adds one.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Xml.Linq
Imports SolbeLia.Library.Xml

Partial Public Class StringCollection
    Inherits ObservableCollection(Of [String])

    Private ReadOnly _sectionElement As XElement
    Private ReadOnly _stringResource As StringResource

    Protected Overrides Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
        MyBase.OnCollectionChanged(e)

        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                ' This allows editing of nested childNodes and their newly added child nodes
                For Each nodeObject In e.NewItems
                    Dim node = CType(nodeObject, [String])
                    _sectionElement.Add(node.Element)
                Next
                Exit Select

            Case NotifyCollectionChangedAction.Remove
                For Each nodeObject In e.OldItems
                    CType(nodeObject, [String]).Element.Remove()
                Next

            Case NotifyCollectionChangedAction.Replace
                For i = 0 To e.OldItems.Count - 1
                    CType(e.OldItems(i), [String]).Element.ReplaceWith(CType(e.NewItems(i), [String]).Element)
                Next

            Case NotifyCollectionChangedAction.Move
                ' Items already holds the new order here, so the element goes before the item
                ' after its new index, or at the end when none follows. Example: moving c from 0
                ' to 2 in a, b, c gives b, c, a, and index 3 is not below Count 3, so a is
                ' appended; moving c from 2 to 0 gives c, a, b, so c goes before a's element.
                Dim moved = CType(e.NewItems(0), [String]).Element
                moved.Remove()
                If e.NewStartingIndex + 1 < Count Then
                    Items(e.NewStartingIndex + 1).Element.AddBeforeSelf(moved)
                Else
                    _sectionElement.Add(moved)
                End If

            Case NotifyCollectionChangedAction.Reset
                ' String elements are detached in ClearItems; nested sections stay in place.
                Exit Select
        End Select
    End Sub

    Protected Overrides Sub ClearItems()
        For Each s In Me
            If s IsNot Nothing Then s.Element.Remove()
        Next
        MyBase.ClearItems()
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As [String]
        Get
            Dim stringList = From s In Me Where s IsNot Nothing AndAlso s.Name.Equals(name)

            Dim createdString = From s In stringList Select s

            Dim myString As [String] = Nothing
            If createdString.Count > 0 Then
                myString = createdString.First()
            Else
                myString = New [String](name, _stringResource)
                Me.Add(myString)
            End If

            Return myString
        End Get
    End Property
End Class
