Imports SolidWorks.Interop.swconst
Imports SW = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession

	Partial Public Class SolidWorksSelectionManager

		''' <summary>
		''' Listens to the selection and destroy notifications of the document and to the changes of the
		''' selections collection while the manager is enabled.
		''' </summary>
		Private Sub AddHandlers()
			If _handlersAttached OrElse Not IsEnabled OrElse _modelDoc Is Nothing Then Return
			Select Case _modelDoc.GetType()
				Case swDocumentTypes_e.swDocPART
					_part = TryCast(_modelDoc, SW.PartDoc)
					AddHandler _part.NewSelectionNotify, AddressOf NewSelectionNotify
					AddHandler _part.ClearSelectionsNotify, AddressOf ClearSelectionsNotify
					AddHandler _part.DestroyNotify, AddressOf DestroyNotify
				Case swDocumentTypes_e.swDocASSEMBLY
					_assembly = TryCast(_modelDoc, SW.AssemblyDoc)
					AddHandler _assembly.NewSelectionNotify, AddressOf NewSelectionNotify
					AddHandler _assembly.ClearSelectionsNotify, AddressOf ClearSelectionsNotify
					AddHandler _assembly.DestroyNotify, AddressOf DestroyNotify
				Case swDocumentTypes_e.swDocDRAWING
					_drawing = TryCast(_modelDoc, SW.DrawingDoc)
					AddHandler _drawing.NewSelectionNotify, AddressOf NewSelectionNotify
					AddHandler _drawing.ClearSelectionsNotify, AddressOf ClearSelectionsNotify
					AddHandler _drawing.DestroyNotify, AddressOf DestroyNotify
			End Select
			If Selections IsNot Nothing Then AddHandler Selections.CollectionChanged, AddressOf Selections_CollectionChanged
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
			If Selections IsNot Nothing Then RemoveHandler Selections.CollectionChanged, AddressOf Selections_CollectionChanged
			_handlersAttached = False
		End Sub

	End Class

End Namespace
