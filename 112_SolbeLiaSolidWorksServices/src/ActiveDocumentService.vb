' Wraps a SolidWorks application object so callers can read the active document's name, activate
' an open document by file name and subscribe to a single change event. The constructor stores the
' application and calls AttachHandlers, and disposal calls RemoveHandlers and drops the reference.
' The two notify functions turn SolidWorks notifications into ActiveModelChanged. While
' RaiseEvents is false, an active-document change is only recorded in a dirty flag, and switching
' RaiseEvents back on raises one deferred event.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolbeLia.Interfaces
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Threading

Partial Public Class ActiveDocumentService
    Inherits DependencyObject
    Implements IActiveDocumentService
    Implements IDisposable

    Private _solidWorks As SldWorks

    <CLSCompliant(False)>
    Public Sub New(ByVal solidWorks As SldWorks)
        _solidWorks = solidWorks
        AttachHandlers()
    End Sub


    ''' <summary>
    ''' Set when an active-document change arrives while events are suppressed, and cleared on every
    ''' assignment to RaiseEvents.
    ''' </summary>
    Private _raiseEventsIsDirty As Boolean

    Private _raiseEvents As Boolean
    Public Property RaiseEvents As Boolean Implements IActiveDocumentService.RaiseEvents
        Get
            Return _raiseEvents
        End Get
        Set(value As Boolean)
            _raiseEvents = value
            If _raiseEvents Then
                If _raiseEventsIsDirty Then
                    ' A catch-up event is raised only when turning events on after at least one
                    ' suppressed change, so several suppressed changes collapse into one event.
                    ' Invoke blocks until the dispatcher of the calling thread runs the handler at
                    ' ContextIdle priority.
                    Dispatcher.CurrentDispatcher.Invoke(DispatcherPriority.ContextIdle, New Action(AddressOf HandleActiveModelChanged))
                End If
                _raiseEventsIsDirty = False
            Else
                ' Setting false discards any pending change, so only changes made after
                ' suppression begins are replayed.
                _raiseEventsIsDirty = False
            End If
        End Set
    End Property

    Friend ReadOnly Property SolidWorks As SldWorks
        Get
            Return _solidWorks
        End Get

    End Property


    Public Sub ForceActiveDocumentChanged() Implements IActiveDocumentService.ForceActiveDocumentChanged
        HandleActiveModelChanged()
    End Sub

    ''' <summary> Attempt to activate a document </summary>
    ''' <param name="fileName"> A file to activate. This file should be open</param>
    Public Sub ActivateDocument(ByVal fileName As String) Implements IActiveDocumentService.ActivateDocument
        'Declare the error variable
        Dim err As Integer
        ' An empty name returns without calling SolidWorks.
        If fileName.Equals(String.Empty) Then
            Exit Sub
        End If
        'Tell solid works to make this part active
        _solidWorks.ActivateDoc2(fileName, True, err)
    End Sub

    Friend ReadOnly Property ActiveModel As ModelDoc2
        Get
            Dim swModel As ModelDoc2
            ' TryCast yields Nothing when ActiveDoc is not a ModelDoc2, which callers treat as no
            ' active document.
            swModel = TryCast(_solidWorks.ActiveDoc, ModelDoc2)
            Return swModel
        End Get
    End Property

    Public ReadOnly Property ActiveDocumentName As String Implements IActiveDocumentService.ActiveDocumentName
        Get
            If ActiveModel Is Nothing Then Return String.Empty
            Dim documentPath As String = String.Empty
            Try
                With ActiveModel
                    Try
                        documentPath = .GetPathName()
                    Catch ex As Exception
                        Debug.WriteLine(ex.Message)
                        Debug.WriteLine(ex.StackTrace)
                    End Try
                    ' A document that has never been saved has an empty path, so the title is used
                    ' instead. If the title lacks an extension, one is added from the document
                    ' type: a new part titled "Part1" becomes "Part1.SLDPRT". Other types keep the
                    ' bare title.
                    If documentPath.Equals(String.Empty) Then
                        documentPath = .GetTitle
                        If Path.GetExtension(documentPath).Equals(String.Empty) Then
                            Select Case .GetType
                                Case swDocumentTypes_e.swDocPART
                                    documentPath &= ".SLDPRT"
                                Case swDocumentTypes_e.swDocASSEMBLY
                                    documentPath &= ".SLDASM"
                                Case swDocumentTypes_e.swDocDRAWING
                                    documentPath &= ".SLDDRW"
                            End Select
                        End If
                    End If
                End With
            Catch ex As ExecutionEngineException
                Debug.WriteLine(ex.Message)
                Debug.WriteLine(ex.StackTrace)
            End Try
            Return documentPath
        End Get
    End Property


    ' Raise this event instead of solidworks event.
    Public Event ActiveModelChanged As EventHandler Implements IActiveDocumentService.ActiveDocumentChanged

    Private Sub HandleActiveModelChanged()
        RaiseEvent ActiveModelChanged(Me, EventArgs.Empty)
    End Sub

    Private Function _solidWorks_ActiveModelDocChangeNotify() As Integer
        If _raiseEvents Then
            ' Delivery is deferred through the current dispatcher at ApplicationIdle priority, and
            ' Invoke waits until the handler has run.
            Dispatcher.CurrentDispatcher.Invoke(DispatcherPriority.ApplicationIdle, New Action(AddressOf HandleActiveModelChanged))
        Else
            _raiseEventsIsDirty = True
        End If

        ' Zero is returned to SolidWorks as the notification result.
        Return 0
    End Function

    Private Function _solidWorks_FileNewNotify2(newDoc As Object, docType As Integer, templateName As String) As Integer
        Trace.WriteLine(MethodInfo.GetCurrentMethod.ToString)

        ' Unlike the active-document notification, this raises the event at once and ignores
        ' RaiseEvents.
        RaiseEvent ActiveModelChanged(Me, EventArgs.Empty)
        Return 0
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            ' Handlers are removed whether or not disposing is true. Because of the flag, later
            ' calls do nothing.
            RemoveHandlers()
            _solidWorks = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
