Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Online

  Partial Public Class PropertiesFeatureHolder

    ''' <summary>
    ''' The document whose property notifications this holder listens to, kept so that the same
    ''' document is let go again.
    ''' </summary>
    Private _notifyingDocument As ModelDoc2

    Protected Friend Overrides Sub AddHandlers()
      Dim holder As OnlineDocumentHolder = TryCast(ParentDocument, OnlineDocumentHolder)
      If _notifyingDocument Is Nothing AndAlso holder IsNot Nothing AndAlso holder.Document IsNot Nothing Then
        _notifyingDocument = holder.Document
        Select Case _notifyingDocument.GetType
          Case swDocumentTypes_e.swDocPART
            Dim part As PartDoc = DirectCast(_notifyingDocument, PartDoc)
            AddHandler part.AddCustomPropertyNotify, AddressOf AddCustomPropertyNotifyEventHandler
            AddHandler part.ChangeCustomPropertyNotify, AddressOf ChangeCustomPropertyNotifyEventHandler
            AddHandler part.DeleteCustomPropertyNotify, AddressOf DeleteCustomPropertyNotifyEventHandler
          Case swDocumentTypes_e.swDocASSEMBLY
            Dim assembly As AssemblyDoc = DirectCast(_notifyingDocument, AssemblyDoc)
            AddHandler assembly.AddCustomPropertyNotify, AddressOf AddCustomPropertyNotifyEventHandler
            AddHandler assembly.ChangeCustomPropertyNotify, AddressOf ChangeCustomPropertyNotifyEventHandler
            AddHandler assembly.DeleteCustomPropertyNotify, AddressOf DeleteCustomPropertyNotifyEventHandler
          Case swDocumentTypes_e.swDocDRAWING
            Dim drawing As DrawingDoc = DirectCast(_notifyingDocument, DrawingDoc)
            AddHandler drawing.AddCustomPropertyNotify, AddressOf AddCustomPropertyNotifyEventHandler
            AddHandler drawing.ChangeCustomPropertyNotify, AddressOf ChangeCustomPropertyNotifyEventHandler
            AddHandler drawing.DeleteCustomPropertyNotify, AddressOf DeleteCustomPropertyNotifyEventHandler
        End Select
      End If
      MyBase.AddHandlers()
    End Sub

    Protected Friend Overrides Sub RemoveHandlers()
      If _notifyingDocument IsNot Nothing Then
        Select Case _notifyingDocument.GetType
          Case swDocumentTypes_e.swDocPART
            Dim part As PartDoc = DirectCast(_notifyingDocument, PartDoc)
            RemoveHandler part.AddCustomPropertyNotify, AddressOf AddCustomPropertyNotifyEventHandler
            RemoveHandler part.ChangeCustomPropertyNotify, AddressOf ChangeCustomPropertyNotifyEventHandler
            RemoveHandler part.DeleteCustomPropertyNotify, AddressOf DeleteCustomPropertyNotifyEventHandler
          Case swDocumentTypes_e.swDocASSEMBLY
            Dim assembly As AssemblyDoc = DirectCast(_notifyingDocument, AssemblyDoc)
            RemoveHandler assembly.AddCustomPropertyNotify, AddressOf AddCustomPropertyNotifyEventHandler
            RemoveHandler assembly.ChangeCustomPropertyNotify, AddressOf ChangeCustomPropertyNotifyEventHandler
            RemoveHandler assembly.DeleteCustomPropertyNotify, AddressOf DeleteCustomPropertyNotifyEventHandler
          Case swDocumentTypes_e.swDocDRAWING
            Dim drawing As DrawingDoc = DirectCast(_notifyingDocument, DrawingDoc)
            RemoveHandler drawing.AddCustomPropertyNotify, AddressOf AddCustomPropertyNotifyEventHandler
            RemoveHandler drawing.ChangeCustomPropertyNotify, AddressOf ChangeCustomPropertyNotifyEventHandler
            RemoveHandler drawing.DeleteCustomPropertyNotify, AddressOf DeleteCustomPropertyNotifyEventHandler
        End Select
        _notifyingDocument = Nothing
      End If
      MyBase.RemoveHandlers()
    End Sub

  End Class

End Namespace
