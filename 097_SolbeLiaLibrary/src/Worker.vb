' Base for background jobs. A subclass supplies DoWork, and Start runs it on a thread-pool thread
' or on the caller's thread, then reports completion or the exception through notifications
' inherited from ObservableBase. The lock makes the busy check and the setting of _isWorking one
' step, so a second Start during a run throws. When DoWork ends either way, the finally block
' clears both flags, so the worker can be started again. Cancel only raises a flag, exposed as
' IsCanceled, for DoWork to check.
Imports SolbeLia.Interfaces.Application
Imports System.Xml.Linq

Public MustInherit Class Worker(Of T)
    Inherits ObservableBase(Of T)
    Implements IWorker(Of T)

    Private ReadOnly _name As String
    Private _isCanceled As Boolean
    Private _isWorking As Boolean
    Private ReadOnly _startLock As New Object()

    Public Sub New()
        MyBase.New()
        ' The default name is the concrete class name, e.g. a subclass FileWorker is named
        ' "FileWorker".
        _name = Me.GetType.Name
    End Sub
    Public Sub New(name As String)
        MyBase.New()
        _name = name
    End Sub

    Public ReadOnly Property Name As String Implements IWorker(Of T).Name
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property IsCanceled As Boolean Implements IWorker(Of T).IsCanceled
        Get
            Return _isCanceled
        End Get
    End Property
    Public ReadOnly Property IsWorking As Boolean Implements IWorker(Of T).IsWorking
        Get
            Return _isWorking
        End Get
    End Property

    Public Sub Start() Implements IWorker(Of T).Start
        Call Start(True)
    End Sub
    Public Sub Start(async As Boolean) Implements IWorker(Of T).Start
        SyncLock _startLock
            If _isWorking Then Throw New InvalidOperationException("Worker is already started.")
            _isWorking = True
        End SyncLock
        If async Then
            ' StartWork's Object parameter matches the WaitCallback signature, and its value is
            ' ignored.
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf StartWork)
        Else
            ' In synchronous mode the work and its notifications finish before Start returns, and
            ' exceptions from DoWork go to NotifyOnError rather than to the caller.
            Call StartWork(Nothing)
        End If
    End Sub

    Public Overridable Sub Cancel() Implements IWorker(Of T).Cancel
        _isCanceled = True
    End Sub
    Private Sub StartWork(data As Object)
        _isWorking = True
        Try
            DoWork()
            ' Completion is reported only when DoWork returns normally; an exception skips this
            ' line and goes to NotifyOnError.
            NotifyOnCompleted()
        Catch ex As Exception
            NotifyOnError(ex)
        Finally
            _isWorking = False
            _isCanceled = False
        End Try
    End Sub
    Protected MustOverride Sub DoWork()

    Public Overridable Function ToXml() As XElement Implements IWorker(Of T).ToXml
        Dim xmlElement As New XElement(Me.GetType.Name)
        ' The Name attribute is left out for a null or empty name, e.g. one built with
        ' New(Nothing).
        If Not String.IsNullOrEmpty(_name) Then
            xmlElement.Add(New XAttribute("Name", _name))
        End If
        Return xmlElement
    End Function
    Public Overrides Function ToString() As String
        Return _name
    End Function
End Class
