''' <summary>
''' Defines the contracts for a data adapter that starts up, reports its connection state, and
''' opens, fetches or creates workbooks. Each workbook holds a reference back to its adapter and
''' hands out ranges by address. Each range is a presenter that raises property-change
''' notifications. The adapter, workbooks and presenters are all disposable.
''' </summary>
Public Enum ConnectionState
    ''' <summary>
    ''' As the zero value, Disconnected is what an unassigned ConnectionState variable or field
    ''' holds.
    ''' </summary>
    Disconnected = 0
    ConnectedToRunningInstance = 1
    ConnectedToNewInstance = 2
End Enum

Public Interface IDataAdapter
    Inherits IDisposable
    Sub StartUp()
    ReadOnly Property ConnectionState As ConnectionState

    Sub ShutDown()

    Property IsVisible As Boolean

    Function GetWorkbook(ByVal fileName As String) As IWorkbook
    Function OpenWorkbook(ByVal fileName As String, ByVal openAsReadOnly As Boolean) As IWorkbook

    Function CreateWorkbook() As IWorkbook
    Function CreateWorkbook(ByVal templateName As String) As IWorkbook

End Interface


Public Interface IPresenter
    Inherits System.ComponentModel.INotifyPropertyChanged, IDisposable

    Property IsEnabled As Boolean
    Property IsVisible As Boolean

End Interface
Public Interface IWorkbook
    Inherits IDisposable

    ReadOnly Property DataAdapter As IDataAdapter
    ReadOnly Property FileName As String
    ReadOnly Property WasOpened As Boolean

    Sub Activate()
    Sub Save()
    Sub SaveAs(ByVal fileName As String)
    Sub Close()

    Function GetRange(ByVal address As String, ByVal transpose As Boolean) As IRange

End Interface

Public Interface IListRange
    Inherits IRange

    ReadOnly Property Value As IEnumerable(Of Object)
End Interface


''' <summary>
''' Because IRange inherits IPresenter, single-cell and list ranges alike carry IsEnabled, IsVisible
''' and the PropertyChanged event.
''' </summary>
Public Interface IRange
    Inherits IPresenter

    ReadOnly Property Address As String
    Sub NotifyValueUpdated()
    Sub NotifyCalculated()

End Interface

Public Interface ISingleCellRange
    Inherits IRange

    Property Value As Object
End Interface
