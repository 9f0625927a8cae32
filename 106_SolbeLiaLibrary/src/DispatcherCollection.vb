' An ObservableCollection tied to the Dispatcher of the thread that created it. Add, Remove and
' Clear run directly on that thread and are otherwise marshalled to it with a synchronous Invoke,
' so CollectionChanged fires on the dispatcher thread. These methods use Shadows, so calls made
' through a base-class or interface reference skip the marshalling.
Imports System.Collections.ObjectModel
Imports System.Windows.Threading
Imports System.Collections.Generic
Public Class DispatcherCollection(Of T)
    Inherits ObservableCollection(Of T)

    Private _dispatcher As Dispatcher

#Region "Constructor and Destructor"

    Public Sub New()
        MyBase.New()
        ' CurrentDispatcher belongs to the constructing thread, creating one if needed, so the
        ' collection should be built on the thread that owns the bound UI.
        Me._dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The Dispatcher on which the CollectionChanged events will be get thrown.
    ''' </summary>
    Public ReadOnly Property Dispatcher As Dispatcher
        Get
            Return Me._dispatcher
        End Get
    End Property

#End Region

#Region "Public Methods"
    Public Shadows Sub Remove(item As T)
        If Me._dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            MyBase.Remove(item)
        Else
            ' Invoke blocks the caller until the dispatcher thread has finished the removal.
            Me._dispatcher.Invoke(New Action(Of T)(AddressOf MyBase.Remove), item)
        End If
    End Sub
    Public Shadows Sub Add(ByVal item As T)
        If Me._dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            MyBase.Add(item)
        Else
            Me._dispatcher.Invoke(New Action(Of T)(AddressOf MyBase.Add), item)
        End If
    End Sub

    Public Sub AddRange(ByVal items As IEnumerable(Of T))
        If items Is Nothing Then Throw New ArgumentNullException("items")

        ' Items are added one at a time, raising one change event per item.
        For Each item As T In items
            Me.Add(item)
        Next
    End Sub

    Public Shadows Sub Clear()
        If Me._dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            MyBase.Clear()
        Else
            Me._dispatcher.Invoke(New Action(AddressOf MyBase.Clear))
        End If
    End Sub

#End Region
End Class
