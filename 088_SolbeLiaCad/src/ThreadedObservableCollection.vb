' ObservableCollection that captures the dispatcher of the constructing thread and routes Add and
' Remove through it synchronously, so change notifications are raised on that thread. Fill runs
' the overridable DoFill until one call reports success; Invalidate re-arms it. Add and Remove are
' Overloads, not overrides, so calls through a base-class reference bypass the dispatcher.
Imports System.Collections.ObjectModel
Imports System.Threading
Imports SolbeLia.Interfaces
Imports SolbeLia.EnterpriseLibrary
Imports System.Windows.Threading

Public Class ThreadedObservableCollection(Of T)
    Inherits ObservableCollection(Of T)

    Private _fillThread As Thread

    Private _dispatcher As Dispatcher
    Private _shouldFill As Boolean = True

#Region "Ctors / Init"

    Sub New()
        MyBase.New()

        Me._dispatcher = Dispatcher.CurrentDispatcher
    End Sub

    Sub New(list As IList(Of T))
        MyBase.New(list)

        Me._dispatcher = Dispatcher.CurrentDispatcher
    End Sub

    Sub New(collection As IEnumerable(Of T))
        MyBase.New(collection)

        Me._dispatcher = Dispatcher.CurrentDispatcher
    End Sub

#End Region


    Public Sub Fill()

        If _shouldFill Then
            InternalFill()
        End If

    End Sub

    Private Sub InternalFill()

        Try
            If DoFill() Then
                ' We only want to fill once
                _shouldFill = False
            End If
        Catch e As ThreadAbortException
            Logging.LogVerbose("Collection filling was aborted")
            _shouldFill = True
            Return
        Catch ex As Exception
            Throw
        Finally
            _fillThread = Nothing
        End Try

    End Sub

    Public Overridable Sub Invalidate()
        _shouldFill = True
    End Sub

    ''' <summary>
    ''' Without an explicit Return this base version yields False, so a collection that does not
    ''' override it is never marked filled.
    ''' </summary>
    Protected Overridable Function DoFill() As Boolean

        Logging.LogVerbose("Filling collection...")

    End Function

#Region "Synchronous overrides to make it thread safe"

    Public Overloads Sub Add(item As T)
        _dispatcher.Invoke(New Action(Of T)(AddressOf MyBase.Add), item)
    End Sub

    Public Overloads Sub Remove(item As T)
        _dispatcher.Invoke(New Action(Of T)(AddressOf MyBase.Remove), item)
    End Sub

#End Region


End Class
