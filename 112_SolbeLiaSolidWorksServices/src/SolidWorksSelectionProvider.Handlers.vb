Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Partial Public Class SolidWorksSelectionProvider

    ''' <summary>
    ''' Listens to the selection and destroy notifications of the current document and to the
    ''' changes of the selections collection, while the provider is enabled.
    ''' </summary>
    Private Sub AddHandlers()
        If _handlersAttached OrElse Not _isEnabled Then Return
        If _modelDoc IsNot Nothing Then
            Select Case _modelDoc.GetType
                Case swDocumentTypes_e.swDocPART
                    _part = TryCast(_modelDoc, PartDoc)
                Case swDocumentTypes_e.swDocASSEMBLY
                    _assembly = TryCast(_modelDoc, AssemblyDoc)
                Case swDocumentTypes_e.swDocDRAWING
                    _drawing = TryCast(_modelDoc, DrawingDoc)
            End Select
        End If
        If _part IsNot Nothing Then
            AddHandler _part.NewSelectionNotify, AddressOf NewSelectionNotify
            AddHandler _part.ClearSelectionsNotify, AddressOf ClearSelectionsNotify
            AddHandler _part.DestroyNotify, AddressOf DestroyNotify
        End If
        If _assembly IsNot Nothing Then
            AddHandler _assembly.NewSelectionNotify, AddressOf NewSelectionNotify
            AddHandler _assembly.ClearSelectionsNotify, AddressOf ClearSelectionsNotify
            AddHandler _assembly.DestroyNotify, AddressOf DestroyNotify
        End If
        If _drawing IsNot Nothing Then
            AddHandler _drawing.NewSelectionNotify, AddressOf NewSelectionNotify
            AddHandler _drawing.ClearSelectionsNotify, AddressOf ClearSelectionsNotify
            AddHandler _drawing.DestroyNotify, AddressOf DestroyNotify
        End If
        If _selections IsNot Nothing Then
            AddHandler _selections.CollectionChanged, AddressOf Selections_CollectionChanged
        End If
        _handlersAttached = True
    End Sub

    Private Sub RemoveHandlers()
        If Not _handlersAttached Then Return
        If _part IsNot Nothing Then
            RemoveHandler _part.NewSelectionNotify, AddressOf NewSelectionNotify
            RemoveHandler _part.ClearSelectionsNotify, AddressOf ClearSelectionsNotify
            RemoveHandler _part.DestroyNotify, AddressOf DestroyNotify
        End If
        If _assembly IsNot Nothing Then
            RemoveHandler _assembly.NewSelectionNotify, AddressOf NewSelectionNotify
            RemoveHandler _assembly.ClearSelectionsNotify, AddressOf ClearSelectionsNotify
            RemoveHandler _assembly.DestroyNotify, AddressOf DestroyNotify
        End If
        If _drawing IsNot Nothing Then
            RemoveHandler _drawing.NewSelectionNotify, AddressOf NewSelectionNotify
            RemoveHandler _drawing.ClearSelectionsNotify, AddressOf ClearSelectionsNotify
            RemoveHandler _drawing.DestroyNotify, AddressOf DestroyNotify
        End If
        If _selections IsNot Nothing Then
            RemoveHandler _selections.CollectionChanged, AddressOf Selections_CollectionChanged
        End If
        _part = Nothing
        _assembly = Nothing
        _drawing = Nothing
        _handlersAttached = False
    End Sub

End Class
