' A feed message that records which worker a sequencing step belongs to and whether that step has
' started or completed. Both constructors pass the message, the source and, optionally, the trace
' level to FeedBase, and store the worker and state unchanged. ToXml extends the base element with
' the worker's type name.
Imports SolbeLia.Interfaces.Application
Imports System.Xml.Linq

Public Class TaskWorkerSequencerFeed
    Inherits FeedBase

    Enum StepState
        [Started]
        [Completed]
    End Enum


    Private ReadOnly _state As StepState
    Private ReadOnly _worker As IWorker(Of IFeed)

    Public Sub New(message As String, source As Object, worker As IWorker(Of IFeed), state As StepState)
        MyBase.New(message, source)
        _state = state
        _worker = worker
    End Sub
    Public Sub New(message As String, source As Object, level As TraceLevel, worker As IWorker(Of IFeed), state As StepState)
        MyBase.New(message, source, level)
        _state = state
        _worker = worker
    End Sub

    Public ReadOnly Property State As StepState
        Get
            Return _state
        End Get
    End Property
    Public ReadOnly Property Worker As IWorker(Of IFeed)
        Get
            Return _worker
        End Get
    End Property

    Public Overrides Function ToXml() As XElement
        Dim value As XElement = MyBase.ToXml
        ' GetType gives the runtime class, so a concrete worker reports its own class name rather
        ' than the interface name.
        value.Add(New XElement("WorkerTypeName", Me.Worker.GetType.Name))
        Return value
    End Function
End Class
