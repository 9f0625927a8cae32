Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Xml.Linq
Imports SolbeLia.Library.Xml

Partial Public Class LanguageCollection
    Inherits ObservableCollection(Of Language)

    Private ReadOnly _rootElement As XElement
    Private ReadOnly _stringResource As StringResource


    ''' <summary>
    ''' Mirrors collection changes into the root element. The base call comes first, so
    ''' CollectionChanged handlers run before the XML is updated.
    ''' </summary>
    Protected Overrides Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
        MyBase.OnCollectionChanged(e)

        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                ' This allows editing of nested childNodes and their newly added child nodes
                For Each nodeObject In e.NewItems
                    Dim node = CType(nodeObject, Language)
                    _rootElement.Add(node.Element)
                Next
                Exit Select

            Case NotifyCollectionChangedAction.Remove
                For Each nodeObject In e.OldItems
                    CType(nodeObject, Language).Element.Remove()
                Next

            Case NotifyCollectionChangedAction.Replace
                For i = 0 To e.OldItems.Count - 1
                    CType(e.OldItems(i), Language).Element.ReplaceWith(CType(e.NewItems(i), Language).Element)
                Next

            Case NotifyCollectionChangedAction.Reset
                ' Reset removes every child element of the root, not only language elements.
                _rootElement.Elements().Remove()
                Exit Select
        End Select
    End Sub


    ''' <summary>
    ''' Matching ignores letter case, as the stored name is the culture's. An unknown name creates and
    ''' attaches a new language. A name that is not a valid culture makes CultureInfo throw.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal name As String) As Language
        Get
            Dim sectionGroup = From s In Me Where s.Name.Equals(name, StringComparison.OrdinalIgnoreCase)
            Dim createdNodes = From s In sectionGroup Select s

            Dim node As Language = Nothing
            If createdNodes.Count > 0 Then
                node = createdNodes.First()
            Else
                node = New Language(name, _stringResource)
                Add(node)
            End If
            Return node
        End Get
    End Property

End Class
