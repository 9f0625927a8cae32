' Gives a custom action running in save-as mode its mode, its application and one selected item.
' When no item is passed in, Selections builds one on first use from the CAD document: a document
' reference, then a BomRow over it, then an Item keyed by that row. Dispose releases only the
' objects that Selections built.
Namespace SolbeLia.ObveVik
Public Class SaveAsModeExecutionContext
    Inherits CustomActionExecutionContext

    Friend Sub New(mode As SaveAsMode, reference As CustomActionReferenceSection, item As Item, document As Interfaces.Cad.IDocument)
        MyBase.New(reference)
        _mode = mode
        _item = item
        _document = document
    End Sub

    Public Overrides ReadOnly Property Mode As DocumentManagerMode
        Get
            Return _mode
        End Get
    End Property

    Public Overrides ReadOnly Property Application As Application
        Get
            Return _mode.Application
        End Get
    End Property

    Public Overrides ReadOnly Property Selections As IEnumerable(Of Item)
        Get
            ' Built only on the first call; later calls return the same item.
            If _item Is Nothing Then
                ' The lambda reads Mode each time it runs rather than capturing its value now.
                _docRef = New DocumentReference(Function() Mode, _document, String.Empty)
                _bomRow = New BomRow(Mode, _docRef, Nothing)
                _item = New Item(Nothing, _bomRow.Key, _bomRow, Nothing, Nothing, Nothing)
            End If
            ' Always a one-element sequence.
            Return {_item}
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        ' Only the item, row and reference created in Selections are disposed; an item passed to the
        ' constructor is just released.
        If _bomRow IsNot Nothing Then
            If _item IsNot Nothing Then
                _item.Dispose()
            End If
            _bomRow.Dispose()
            _bomRow = Nothing
        End If
        If _docRef IsNot Nothing Then
            _docRef.Dispose()
            _docRef = Nothing
        End If
        If _item IsNot Nothing Then
            _item = Nothing
        End If
        ' Releases the mode last, after the objects that may have used it are disposed.
        _mode = Nothing
    End Sub

    Private _mode As SaveAsMode
    Private _item As Item
    Private _document As Interfaces.Cad.IDocument
    Private _docRef As DocumentReference
    Private _bomRow As BomRow
End Class
End Namespace
