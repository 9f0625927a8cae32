Imports SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
Partial Public Class Document

	''' <summary>
	''' The native document whose notifications are attached; RemoveHandlers detaches from it even when
	''' the native reference has been dropped since.
	''' </summary>
	Private _eventSource As ModelDoc2

	''' <summary>
	''' Attaches the handlers of the native document's destroy, save, rebuild, configuration and rename
	''' notifications.
	''' </summary>
	Private Sub AddHandlers()
		If _handlersAttached OrElse _nativeDocument Is Nothing Then Return
		_eventSource = _nativeDocument
		If TypeOf _eventSource Is PartDoc Then
			Dim part = CType(_eventSource, PartDoc)
			AddHandler part.DestroyNotify2, AddressOf DocumentDestroyNotifyHandler
			AddHandler part.FileSaveAsNotify2, AddressOf FileSaveAsNotifyHandler
			AddHandler part.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
			AddHandler part.FileSavePostCancelNotify, AddressOf FileSavePostCancelNotifyHandler
			AddHandler part.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
			AddHandler part.ActiveConfigChangePostNotify, AddressOf ActiveConfigurationChangePostNotifyHandler
			AddHandler part.RenameItemNotify, AddressOf EntityRenamedHandler
		ElseIf TypeOf _eventSource Is AssemblyDoc Then
			Dim assembly = CType(_eventSource, AssemblyDoc)
			AddHandler assembly.DestroyNotify2, AddressOf DocumentDestroyNotifyHandler
			AddHandler assembly.FileSaveAsNotify2, AddressOf FileSaveAsNotifyHandler
			AddHandler assembly.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
			AddHandler assembly.FileSavePostCancelNotify, AddressOf FileSavePostCancelNotifyHandler
			AddHandler assembly.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
			AddHandler assembly.ActiveConfigChangePostNotify, AddressOf ActiveConfigurationChangePostNotifyHandler
			AddHandler assembly.RenameItemNotify, AddressOf EntityRenamedHandler
		ElseIf TypeOf _eventSource Is DrawingDoc Then
			Dim drawing = CType(_eventSource, DrawingDoc)
			AddHandler drawing.DestroyNotify2, AddressOf DocumentDestroyNotifyHandler
			AddHandler drawing.FileSaveAsNotify2, AddressOf FileSaveAsNotifyHandler
			AddHandler drawing.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
			AddHandler drawing.FileSavePostCancelNotify, AddressOf FileSavePostCancelNotifyHandler
			AddHandler drawing.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
			AddHandler drawing.RenameItemNotify, AddressOf EntityRenamedHandler
		End If
		_handlersAttached = True
	End Sub

	Private Sub RemoveHandlers()
		If Not _handlersAttached Then Return
		If TypeOf _eventSource Is PartDoc Then
			Dim part = CType(_eventSource, PartDoc)
			RemoveHandler part.DestroyNotify2, AddressOf DocumentDestroyNotifyHandler
			RemoveHandler part.FileSaveAsNotify2, AddressOf FileSaveAsNotifyHandler
			RemoveHandler part.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
			RemoveHandler part.FileSavePostCancelNotify, AddressOf FileSavePostCancelNotifyHandler
			RemoveHandler part.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
			RemoveHandler part.ActiveConfigChangePostNotify, AddressOf ActiveConfigurationChangePostNotifyHandler
			RemoveHandler part.RenameItemNotify, AddressOf EntityRenamedHandler
		ElseIf TypeOf _eventSource Is AssemblyDoc Then
			Dim assembly = CType(_eventSource, AssemblyDoc)
			RemoveHandler assembly.DestroyNotify2, AddressOf DocumentDestroyNotifyHandler
			RemoveHandler assembly.FileSaveAsNotify2, AddressOf FileSaveAsNotifyHandler
			RemoveHandler assembly.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
			RemoveHandler assembly.FileSavePostCancelNotify, AddressOf FileSavePostCancelNotifyHandler
			RemoveHandler assembly.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
			RemoveHandler assembly.ActiveConfigChangePostNotify, AddressOf ActiveConfigurationChangePostNotifyHandler
			RemoveHandler assembly.RenameItemNotify, AddressOf EntityRenamedHandler
		ElseIf TypeOf _eventSource Is DrawingDoc Then
			Dim drawing = CType(_eventSource, DrawingDoc)
			RemoveHandler drawing.DestroyNotify2, AddressOf DocumentDestroyNotifyHandler
			RemoveHandler drawing.FileSaveAsNotify2, AddressOf FileSaveAsNotifyHandler
			RemoveHandler drawing.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
			RemoveHandler drawing.FileSavePostCancelNotify, AddressOf FileSavePostCancelNotifyHandler
			RemoveHandler drawing.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
			RemoveHandler drawing.RenameItemNotify, AddressOf EntityRenamedHandler
		End If
		_eventSource = Nothing
		_handlersAttached = False
	End Sub

End Class
End Namespace
